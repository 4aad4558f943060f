#!/usr/bin/env bash
# FTP on 127.0.0.1:2121 and explicit FTPS on 127.0.0.1:2990 (pyftpdlib, .ci/services/ftpd.py):
# user backoffice, password backoffice, both in the folder /var/tmp/backoffice-ftp. The FTPS
# server's own certificate is added to the machine's trusted ones (Mono's too), as a client trusts its server.
set -e
here=$(cd "$(dirname "$0")" && pwd)
dir=/var/tmp/backoffice-ftp
crt=/usr/local/share/ca-certificates/backoffice-ftp.crt
mkdir -p $dir
up() { (exec 3<>/dev/tcp/127.0.0.1/$1) 2>/dev/null; }
if [ ! -f $dir.key ] || [ ! -f $crt ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=127.0.0.1 \
    -addext subjectAltName=IP:127.0.0.1 -keyout $dir.key -out $crt 2>/dev/null
  update-ca-certificates >/dev/null 2>&1
fi
for port in 2121 2990; do
  if ! up $port; then
    tls=; [ $port = 2990 ] && tls="$crt $dir.key"
    (setsid /usr/bin/python3 "$here/ftpd.py" $port $dir $tls >$dir-$port.log 2>&1 < /dev/null &)
    for _ in $(seq 40); do up $port && break; sleep 0.25; done
    up $port || { cat $dir-$port.log; exit 1; }
  fi
done
echo "ftp: ready on 127.0.0.1:2121 (FTPS 2990)"
