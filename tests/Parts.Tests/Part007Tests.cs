/*
 * Checks that ConnectFTPS, called through the inherited Run with this ProgId, copies both files of
 * a server folder into Local and removes them from the server only when DeletaArquivoDownload is
 * S.
 */
using System.IO;
using Xunit;

namespace Parts.Tests
{
    public class Part007Tests : FtpPartTests
    {
        protected override string ProgId => "ECRFTPNET25.ECRFTPNET";

        /// <summary>
        /// Both rows reach the same folder in different ways. The first puts the port in the
        /// address with PortaFTP=0 and asks for deletion. The second gives the port as
        /// PortaFTP=2990 with no port in the address, and keeps the files.
        /// </summary>
        [Theory]
        [InlineData("127.0.0.1:2990/Part007Ftps", "PortaFTP=0", "S")]
        [InlineData("127.0.0.1/Part007Ftps", "PortaFTP=2990", "N")]
        public void ConnectFTPS_downloads_every_file_of_the_folder_and_deletes_it_there_only_with_S(string address, string porta, string deleta)
        {
            string server = Directory.CreateDirectory(FtpRoot + "/Part007Ftps").FullName;
            File.WriteAllText(server + "/a.txt", "um");
            File.WriteAllText(server + "/b.txt", "dois");
            var result = Run("ConnectFTPS", address, Local, porta, "DeletaArquivoDownload=" + deleta);
            Assert.Equal(true, result["Return"]);
            Assert.Equal("um", File.ReadAllText(Path.Combine(Local, "a.txt")));
            Assert.Equal("dois", File.ReadAllText(Path.Combine(Local, "b.txt")));
            // With N both files stay, so the count is 2. With S the folder must be emptied, so it
            // is 0.
            Assert.Equal(deleta == "N" ? 2 : 0, Directory.GetFiles(server).Length);
        }
    }
}
