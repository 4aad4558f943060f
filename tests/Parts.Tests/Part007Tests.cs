using System.IO;
using Xunit;

namespace Parts.Tests
{
    public class Part007Tests : FtpPartTests
    {
        protected override string ProgId => "ECRFTPNET25.ECRFTPNET";

        [Fact]
        public void ConnectFTPS_downloads_every_file_of_the_folder_and_deletes_it_there()
        {
            string server = Directory.CreateDirectory(FtpRoot + "/Part007Ftps").FullName;
            File.WriteAllText(server + "/a.txt", "um");
            File.WriteAllText(server + "/b.txt", "dois");
            var result = Run("ConnectFTPS", "127.0.0.1/Part007Ftps", Local, "PortaFTP=2990");
            Assert.Equal(true, result["Return"]);
            Assert.Equal("um", File.ReadAllText(Path.Combine(Local, "a.txt")));
            Assert.Equal("dois", File.ReadAllText(Path.Combine(Local, "b.txt")));
            Assert.Empty(Directory.GetFiles(server));
        }
    }
}
