/*
 * Runs the upload, download and list-download methods of Mimenia.Common.FTPHelper against the
 * plain server on 2121 and, when ssl is set, the FTPS server on 2990. Call builds the address from
 * the port and appends EnableSSL to the member settings. Each test then checks the files on disk
 * at both ends, and an empty msgRet is the success signal.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Xunit;

namespace Parts.Tests
{
    /// <summary>Mimenia.Common.FTPHelper against the FTP server (2121) and, with EnableSSL, the explicit FTPS one (2990).</summary>
    public class Part015FtpTests : FtpTestBase
    {
        protected override string ProgId => "Mimenia.Common.FTPHelper";

        Dictionary<string, object> Call(string method, bool ssl, params string[] members) =>
            Run(method, Address(false, ssl ? 2990 : 2121), Local, members.Concat(new[] { "EnableSSL=" + ssl }).ToArray());

        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void EnviarArquivo_puts_the_file_in_the_server_folder(bool ssl)
        {
            string remote = Path.Combine(ServerFolder(false), Prefix + ".txt");
            File.WriteAllText(Path.Combine(Local, Prefix + ".txt"), "quinze " + Prefix);
            Assert.Equal("", Call("EnviarArquivo", ssl, "ArquivoUpload=" + Prefix + ".txt")["msgRet"]);
            Assert.Equal("quinze " + Prefix, File.ReadAllText(remote));
        }

        [Theory]
        [InlineData(false, "")]
        [InlineData(true, "")]
        [InlineData(false, "ftp://")]
        public void ReceberArquivo_brings_the_file_and_deletes_it_there(bool ssl, string scheme)
        {
            string remote = Path.Combine(ServerFolder(false), Prefix + ".txt");
            File.WriteAllText(remote, "quinze " + Prefix);
            Assert.Equal("", Call("ReceberArquivo", ssl, "ArquivoDownload=" + Prefix + ".txt", "DeletaArquivoDownload=S", "EnderecoFTP=" + scheme + Address(false, ssl ? 2990 : 2121))["msgRet"]);
            Assert.Equal("quinze " + Prefix, File.ReadAllText(Path.Combine(Local, Prefix + ".txt")));
            Assert.False(File.Exists(remote));
        }

        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void ReceberListadeArquivos_brings_QtdDownload_of_the_matching_files(bool ssl)
        {
            for (int i = 1; i <= 3; i++)
                File.WriteAllText(Path.Combine(ServerFolder(false), Prefix + "-" + i + ".txt"), "lote " + i);
            // The trailing * matches all three files, but QtdDownload=2 caps the transfer at two.
            Assert.Equal("", Call("ReceberListadeArquivos", ssl, "ArquivoDownload=" + Prefix + "*", "QtdDownload=2")["msgRet"]);
            var arrived = Directory.GetFiles(Local);
            Assert.Equal(2, arrived.Length);
            // file[Length - 5] is the digit just before ".txt", so each arrived file must hold the
            // content written for its own number.
            Assert.All(arrived, file => Assert.Equal("lote " + file[file.Length - 5], File.ReadAllText(file)));
        }
    }
}
