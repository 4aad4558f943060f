/*
 * Calls ConsultaWSCte on IntegraCteBo.E050INTEGRACTEBO with an issuer CNPJ, a token and a CT-e
 * key. The test checks the party fields it fills and its invoice key list, and checks that an
 * unknown key returns 10 with the message naming the key.
 */
using Xunit;

namespace Parts.Tests
{
    // CT-e lookup through the SOAP stand-in (.ci/services/soap.sh, tests/data/soap/cte/).
    public class Part014Tests
    {
        const string Type = "IntegraCteBo.E050INTEGRACTEBO";

        [Fact]
        public void ConsultaWSCte_fills_the_parties_and_invoice_keys()
        {
            var r = HostCall.Run(Type, "ConsultaWSCte", "99888777000199", "TOKEN", "35240199888777000199570010000005671000005678");
            Assert.Equal(0, r["Return"]);
            Assert.Equal("99888777000199", r["cnpjEmit"]);
            Assert.Equal("CAMPINAS", r["MunicipioEmit"]);
            Assert.Equal("COMERCIO DESTINO SA", r["nomeDest"]);
            Assert.Equal("GALPAO 2", r["complementoRemet"]);
            Assert.Equal("PF", r["indicPJPFrecebedor"]);
            Assert.Equal("PARANAGUA", r["municipioRecebedor"]);
            // Every key is followed by a comma, including the last one.
            Assert.Equal("35240111222333000181550010000012341000012345,35240111222333000181550010000012351000012356,", r["chavesNFe"]);
        }

        [Fact]
        public void ConsultaWSCte_unknown_key_returns_10()
        {
            var r = HostCall.Run(Type, "ConsultaWSCte", "99888777000199", "TOKEN", "999");
            Assert.Equal(10, r["Return"]);
            Assert.Equal("Erro na integração com a FR: Documento 999 não encontrado", r["msgRet"]);
        }
    }
}
