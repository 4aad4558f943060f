/*
 * Runs the same NF-e lookups on 004 and 013, so both must fill the same values. Numbers are
 * compared as boxed objects, so 2650m matches only a decimal and 3 only an int.
 */
using Xunit;

namespace Parts.Tests
{
    // NF-e lookups of 004 and 013 through the SOAP stand-in (.ci/services/soap.sh, tests/data/soap/nfe/).
    public class Part004Tests
    {
        const string Chave = "35240111222333000181550010000012341000012345";

        [Theory]
        [InlineData("E050INTEGRANFE44.Integra")]
        [InlineData("E050INTEGRANFE39.Integra")]
        public void ConsultaWSNFe_fills_the_invoice(string progId)
        {
            var r = HostCall.Run(progId, "ConsultaWSNFe", "99888777000199", "TOKEN", Chave, "S", "N");
            Assert.Equal(0, r["Return"]);
            Assert.Equal("10050.00", r["vNF"]);
            Assert.Equal(2650m, r["pesoB"]);
            Assert.Equal(3, r["qVol"]);
            Assert.Equal("244123456119", r["ieEmit"]);
            Assert.Equal("PR", r["ufDest"]);
            Assert.Equal("44555666000253", r["cnpjEntrega"]);
        }

        [Theory]
        [InlineData("E050INTEGRANFE44.Integra")]
        [InlineData("E050INTEGRANFE39.Integra")]
        public void ConsultaWSNFe_unknown_key_returns_5(string progId)
        {
            // The key 1234 is not found, giving Return 5 with the key quoted in msgRet.
            var r = HostCall.Run(progId, "ConsultaWSNFe", "99888777000199", "TOKEN", "1234", "S", "N");
            Assert.Equal(5, r["Return"]);
            Assert.Equal("Serviço de consulta de nota fiscal da FR instável. Documento 1234 não encontrado", r["msgRet"]);
        }

        [Fact]
        public void ConsultaWSNFeConecta_with_projeto_imo_stops_at_the_given_exec_of_the_ncm()
        {
            // The last argument is an ODBC string for MariaDB, which does not accept exec, so the
            // NCM insert fails with a syntax error quoting the statement. Values read before that
            // point, vNF and outAllNcm, stay filled.
            var r = HostCall.Run("E050INTEGRANFE44.Integra", "ConsultaWSNFeConecta", "99888777000199", "TOKEN", Chave, "N", "S",
                "Driver={MariaDB Unicode};Server=127.0.0.1;Port=3306;Database=backoffice;User=backoffice;Password=backoffice");
            Assert.Equal(10, r["Return"]);
            Assert.StartsWith("Problema na gravação de NCM.", (string)r["msgRet"]);
            Assert.Contains("near 'exec Sp_061_Insere_Novo_Ncm ?,?'", (string)r["msgRet"]);
            Assert.Equal("10050.00", r["vNF"]);
            Assert.Equal("72085100", r["outAllNcm"]);
        }
    }
}
