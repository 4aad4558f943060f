/*
 * Tests the FTP and SFTP jobs of 006 against local servers whose folders this machine can read, so
 * tests write and check server files straight on disk. FtpTestBase gives each test its own temp
 * folder and file prefix and builds the call's members. FtpPartTests holds the shared theories,
 * which xUnit runs for each class deriving from it. Part006Tests adds the part's id and two cases
 * of its own. Every call goes through HostCall with an empty argument and reads msgRet and Return
 * from the result.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Xunit;

namespace Parts.Tests
{
    /// <summary>A temp folder and a name of its own for each test, the servers of .ci/services/ftp.sh and sftp.sh, and a call with their settings.</summary>
    public abstract class FtpTestBase : IDisposable
    {
        public const string FtpRoot = "/var/tmp/backoffice-ftp";
        protected abstract string ProgId { get; }
        /// <summary>
        /// A new folder for each test, since xUnit makes a new instance per test. Dispose deletes
        /// it with its contents.
        /// </summary>
        protected readonly string Local = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
        /// <summary>
        /// A prefix of t plus eight hex digits, unique to the test, keeps its files apart from
        /// other tests' files on the shared servers.
        /// </summary>
        protected readonly string Prefix = "t" + Guid.NewGuid().ToString("N").Substring(0, 8);

        public void Dispose() => Directory.Delete(Local, true);

        /// <summary>The server's folder as this machine sees it.</summary>
        protected string ServerFolder(bool sftp) => sftp ? "/srv/backoffice-sftp/root/entrada" : Directory.CreateDirectory(FtpRoot + "/" + GetType().Name).FullName;

        /// <summary>
        /// FTP addresses end in a folder named after the test class, the same folder ServerFolder
        /// creates under FtpRoot. The SFTP address maps to the entrada folder.
        /// </summary>
        protected string Address(bool sftp, int port = 2121) => sftp ? "127.0.0.1:2222/entrada" : "127.0.0.1:" + port + "/" + GetType().Name;

        protected Dictionary<string, object> Run(string method, string address, string pastaLocal, params string[] members)
        {
            var values = new Dictionary<string, string> { ["UsuarioFTP"] = "backoffice", ["SenhaFTP"] = "backoffice", ["PastaLocal"] = pastaLocal, ["EnderecoFTP"] = address };
            // Each member is Name=value split at the first =, so values may contain =. Members
            // given here override the defaults above, as SenhaFTP=errada does.
            foreach (var member in members)
                values[member.Substring(0, member.IndexOf('='))] = member.Substring(member.IndexOf('=') + 1);
            return HostCall.Run(ProgId, values, method, "");
        }
    }

    /// <summary>The FTP and SFTP jobs that 006 and 007 share.</summary>
    public abstract class FtpPartTests : FtpTestBase
    {
        protected void AssertUploads(string method, bool sftp, params string[] members)
        {
            string remote = Path.Combine(ServerFolder(sftp), Prefix + ".txt");
            File.WriteAllText(Path.Combine(Local, Prefix + ".txt"), "conteúdo " + Prefix);
            // The local file is named through ArquivoUpload, and any extra members follow it.
            var result = Run(method, Address(sftp), Local, new[] { "ArquivoUpload=" + Prefix + ".txt" }.Concat(members).ToArray());
            Assert.Equal("", result["msgRet"]);
            Assert.Equal("conteúdo " + Prefix, File.ReadAllText(remote));
        }

        [Theory]
        [InlineData("EnviarArquivo", false)]
        [InlineData("EnviarArquivoSFTP", true)]
        public void Upload_puts_the_file_in_the_server_folder(string method, bool sftp) => AssertUploads(method, sftp);

        [Theory]
        [InlineData("ReceberArquivo", false, "S")]
        [InlineData("ReceberArquivo", false, "N")]
        [InlineData("ReceberArquivoSFTP", true, "S")]
        public void Download_brings_the_file_and_deletes_it_there_only_with_S(string method, bool sftp, string deleta)
        {
            string remote = Path.Combine(ServerFolder(sftp), Prefix + ".txt");
            File.WriteAllText(remote, "conteúdo " + Prefix);
            var result = Run(method, Address(sftp), Local, "ArquivoDownload=" + Prefix + ".txt", "DeletaArquivoDownload=" + deleta);
            Assert.Equal("", result["msgRet"]);
            Assert.Equal("conteúdo " + Prefix, File.ReadAllText(Path.Combine(Local, Prefix + ".txt")));
            // The server copy remains only when DeletaArquivoDownload is N.
            Assert.Equal(deleta == "N", File.Exists(remote));
        }

        [Theory]
        [InlineData("ReceberListadeArquivos", false)]
        [InlineData("ReceberListadeArquivosSFTP", true)]
        public void List_download_brings_QtdDownload_of_the_matching_files(string method, bool sftp)
        {
            for (int i = 1; i <= 3; i++)
                File.WriteAllText(Path.Combine(ServerFolder(sftp), Prefix + "-" + i + ".txt"), "lote " + i);
            // Three files match the pattern, and QtdDownload=2 caps the download at two.
            var result = Run(method, Address(sftp), Local, "ArquivoDownload=" + Prefix + "*", "QtdDownload=2");
            Assert.Equal("", result["msgRet"]);
            var arrived = Directory.GetFiles(Local);
            Assert.Equal(2, arrived.Length);
            // file[file.Length - 5] is the digit before .txt, so a file ending -2.txt must hold
            // lote 2.
            Assert.All(arrived, file => Assert.Equal("lote " + file[file.Length - 5], File.ReadAllText(file)));
        }

        [Theory]
        [InlineData("EnviarArquivoSFTP", true, "ArquivoUpload=falta.txt", "O arquivo falta.txt não foi encontrado no diretório {0}.")]
        [InlineData("ReceberArquivo", false, "ArquivoDownload=a.txt", "A pasta {0} não foi encontrado.")]
        public void A_missing_local_file_or_folder_returns_false_with_its_message(string method, bool sftp, string member, string message)
        {
            // This folder is never created. The expected message receives its path through {0}.
            string missing = Path.Combine(Local, "falta");
            var result = Run(method, Address(sftp), missing, member);
            Assert.Equal(false, result["Return"]);
            Assert.Equal(string.Format(message, missing), result["msgRet"]);
        }

        [Theory]
        [InlineData("ReceberArquivo", false, "S")]
        [InlineData("ReceberListadeArquivos", false, "N")]
        [InlineData("ReceberListadeArquivosSFTP", true, "N")]
        public void An_address_with_only_the_host_downloads_from_the_server_root(string method, bool sftp, string deleta)
        {
            // The file sits in the server root, FtpRoot or the SFTP root. The finally block
            // removes it when N leaves it there or an assert fails, and File.Delete does not throw
            // if the file is already gone.
            string remote = Path.Combine(sftp ? "/srv/backoffice-sftp/root" : FtpRoot, Prefix + ".txt");
            File.WriteAllText(remote, "raiz");
            try
            {
                var result = Run(method, sftp ? "127.0.0.1:2222" : "127.0.0.1:2121", Local, "ArquivoDownload=" + Prefix + ".txt", "DeletaArquivoDownload=" + deleta);
                Assert.Equal("", result["msgRet"]);
                Assert.Equal("raiz", File.ReadAllText(Path.Combine(Local, Prefix + ".txt")));
                Assert.Equal(deleta == "N", File.Exists(remote));
            }
            finally { File.Delete(remote); }
        }

        /// <summary>This process's connections to the SFTP server.</summary>
        static int SftpConnections()
        {
            var ss = Process.Start(new ProcessStartInfo("ss", "-tnpH state established dst 127.0.0.1:2222") { RedirectStandardOutput = true, UseShellExecute = false });
            string lines = ss.StandardOutput.ReadToEnd();
            ss.WaitForExit();
            // The comma after the pid keeps pid 12 from matching pid=123.
            return lines.Split('\n').Count(line => line.Contains("pid=" + Process.GetCurrentProcess().Id + ","));
        }

        [Theory]
        [InlineData("EnviarArquivoSFTP", "127.0.0.1:2222/falta", "ArquivoUpload={0}.txt")]
        [InlineData("ReceberArquivoSFTP", "127.0.0.1:2222/entrada", "ArquivoDownload={0}.txt")]
        [InlineData("ReceberListadeArquivosSFTP", "127.0.0.1:2222/entrada", "ArquivoDownload={0}*")]
        public void An_SFTP_call_leaves_no_connection_open(string method, string address, string member)
        {
            // The local file exists so the upload gets as far as the server, whose folder falta is
            // missing. All three cases must leave the connection count as it was before.
            File.WriteAllText(Path.Combine(Local, Prefix + ".txt"), "x");
            int before = SftpConnections();
            Run(method, address, Local, string.Format(member, Prefix));
            Assert.Equal(before, SftpConnections());
        }
    }

    public class Part006Tests : FtpPartTests
    {
        protected override string ProgId => "E066FTPNet01.E066FTPNet";

        [Fact]
        public void Upload_through_FluentFTP_puts_the_file_in_the_server_folder() => AssertUploads("EnviarArquivo", false, "VersaoApiFtp=2");

        [Fact]
        public void A_refused_download_leaves_the_local_file_closed()
        {
            File.WriteAllText(Path.Combine(ServerFolder(false), Prefix + ".txt"), "x");
            // SenhaFTP=errada overrides the default password, so the login is refused.
            var result = Run("ReceberArquivo", Address(false), Local, "ArquivoDownload=" + Prefix + ".txt", "SenhaFTP=errada");
            Assert.Equal(false, result["Return"]);
            // The test has no assert after this line. It passes as long as writing the local file
            // does not throw.
            File.WriteAllText(Path.Combine(Local, Prefix + ".txt"), "livre");
        }
    }
}
