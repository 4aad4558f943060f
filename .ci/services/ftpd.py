# FTP server of the tests (pyftpdlib): user backoffice, password backoffice, folder given;
# with a certificate file, explicit FTPS (AUTH TLS), TLS required on the control and the data
# connections. Usage: ftpd.py PORT FOLDER [CERTFILE KEYFILE]
import fnmatch
import os
import sys
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import FTPHandler, TLS_FTPHandler
from pyftpdlib.servers import FTPServer


class Handler(TLS_FTPHandler if len(sys.argv) > 3 else FTPHandler):
    def ftp_SIZE(self, path):
        # Answers in ASCII mode too, as common servers do: Mono's FtpWebRequest sends SIZE without TYPE I.
        self._current_type, kept = "i", self._current_type
        try:
            return super().ftp_SIZE(path)
        finally:
            self._current_type = kept

    def ftp_NLST(self, path):
        # Takes a wildcard in the name, as common servers do.
        folder, pattern = os.path.split(path)
        if not any(c in pattern for c in "*?[") or not self.fs.isdir(folder):
            return super().ftp_NLST(path)
        names = sorted(fnmatch.filter(self.run_as_current_user(self.fs.listdir, folder), pattern))
        self.push_dtp_data("".join(n + "\r\n" for n in names).encode("utf8"), cmd="NLST")
        return path


if len(sys.argv) > 3:
    Handler.certfile, Handler.keyfile = sys.argv[3], sys.argv[4]
    Handler.tls_control_required = Handler.tls_data_required = True
Handler.authorizer = DummyAuthorizer()
Handler.authorizer.add_user("backoffice", "backoffice", sys.argv[2], perm="elradfmwMT")
FTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
