using Xunit;

namespace Parts.Tests
{
    public class Part005Tests
    {
        [Fact]
        public void GeraPDF_without_html_returns_10()
        {
            var result = HostCall.Run("E061HTMLTOPDF01.E061HTMLTOPDF", "GeraPDF", "");
            Assert.Equal(10, result["Return"]);
            Assert.Equal("Não foi possível carregar o arquivo HTML.", result["msgRet"]);
        }
    }
}
