// Stand-in for Tamir.SharpSsh.jsch (not served on NuGet): only the members that 006 and 007 call,
// handing on to SSH.NET's SftpClient.
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Renci.SshNet;
using Renci.SshNet.Common;

namespace Tamir.SharpSsh.jsch
{
    public class JSch
    {
        public Session getSession(string username, string host, int port)
        {
            return new Session(username, host, port);
        }
    }

    public interface UserInfo
    {
        string getPassword();
        bool promptPassword(string message);
        bool promptYesNo(string message);
    }

    public abstract class SftpProgressMonitor
    {
        public const int GET = 1;
        public abstract void init(int op, string src, string dest, long max);
        public abstract bool count(long count);
        public abstract void end();
    }

    public class SftpException : Exception
    {
        public SftpException(string message, Exception inner) : base(message, inner) { }
    }

    public class Session
    {
        private readonly string username, host;
        private readonly int port;
        private UserInfo userInfo;
        private SftpClient client;

        public Session(string username, string host, int port)
        {
            this.username = username;
            this.host = host;
            this.port = port;
        }

        public void setUserInfo(UserInfo userInfo)
        {
            this.userInfo = userInfo;
        }

        /// <summary>Logs in with the password UserInfo gives; the host key is kept only if UserInfo accepts it.</summary>
        public void connect()
        {
            string password = userInfo.promptPassword("Password for " + username + "@" + host) ? userInfo.getPassword() : "";
            client = new SftpClient(host, port, username, password);
            client.HostKeyReceived += (sender, e) => e.CanTrust = userInfo.promptYesNo("The authenticity of host '" + host + "' can't be established. Continue connecting?");
            client.Connect();
        }

        public void disconnect()
        {
            if (client != null)
                client.Disconnect();
        }

        public Channel openChannel(string type)
        {
            // JSch also opens shell, exec and other channel types; only sftp exists here.
            if (type != "sftp")
                throw new ArgumentException("channel type not supported: " + type);
            return new ChannelSftp(client);
        }
    }

    public abstract class Channel
    {
        /// <summary>The SFTP subsystem was opened with the session's connection.</summary>
        public void connect() { }
    }

    public class ChannelSftp : Channel
    {
        public const int OVERWRITE = 0;
        private readonly SftpClient client;

        internal ChannelSftp(SftpClient client)
        {
            this.client = client;
        }

        public class LsEntry
        {
            private readonly string filename;
            internal LsEntry(string filename) { this.filename = filename; }
            /// <summary>
            /// Only the name is kept; JSch's entry also has the long listing and attributes.
            /// </summary>
            public string getFilename() { return filename; }
        }

        /// <summary>A folder lists its entries; a last part with * or ? lists the names of its folder that fit it.</summary>
        public ArrayList ls(string path)
        {
            return Sftp(() =>
            {
                int slash = path.LastIndexOf('/');
                string folder = slash < 0 ? "." : slash == 0 ? "/" : path.Substring(0, slash);
                string pattern = path.Substring(slash + 1);
                if (pattern.IndexOfAny(new[] { '*', '?' }) < 0)
                {
                    if (!client.GetAttributes(path).IsDirectory)
                        return new ArrayList { new LsEntry(pattern) };
                    folder = path;
                    pattern = "*";
                }
                var fits = new Regex("^" + Regex.Escape(pattern).Replace(@"\*", ".*").Replace(@"\?", ".") + "$");
                return new ArrayList(client.ListDirectory(folder).Where(f => fits.IsMatch(f.Name)).Select(f => new LsEntry(f.Name)).ToList());
            });
        }

        /// <summary>
        /// mode is ignored and the target always overwritten; JSch also resumes or appends for its
        /// other modes.
        /// </summary>
        public void put(string src, string dst, int mode)
        {
            Sftp(() =>
            {
                using (var input = File.OpenRead(src))
                    client.UploadFile(input, dst, true);
                return null;
            });
        }

        public void get(string src, string dst, SftpProgressMonitor monitor, int mode)
        {
            Sftp(() =>
            {
                monitor.init(SftpProgressMonitor.GET, src, dst, client.GetAttributes(src).Size);
                ulong done = 0;
                using (var output = File.Create(dst))
                    client.DownloadFile(src, output, total => { monitor.count((long)(total - done)); done = total; });
                monitor.end();
                return null;
            });
        }

        public void rm(string path)
        {
            Sftp(() => { client.DeleteFile(path); return null; });
        }

        /// <summary>
        /// Both quit and exit close the whole SSH connection here; in JSch they close only the
        /// channel, leaving the session open.
        /// </summary>
        public void quit()
        {
            client.Disconnect();
        }

        public void exit()
        {
            client.Disconnect();
        }

        private static ArrayList Sftp(Func<ArrayList> action)
        {
            try { return action(); }
            catch (SshException e) { throw new SftpException(e.Message, e); }
        }
    }
}
