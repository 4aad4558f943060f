/*
 * Runs the registry lookups of E050INTEGRACLIENTE15.Integra against the SOAP service and reads the
 * filled values by name from the returned dictionary. Return is 0 when the record is loaded, 10
 * when its registration status is refused, and 5 in the RJ Sintegra case.
 */
using Xunit;

namespace Parts.Tests
{
    // Registry lookups through the SOAP stand-in (.ci/services/soap.sh, records in tests/data/soap/cadastro.xml).
    public class Part003Tests
    {
        const string ProgId = "E050INTEGRACLIENTE15.Integra";

        [Fact]
        public void ConsultaWSCliente_PJ_fills_the_company()
        {
            var r = HostCall.Run(ProgId, "ConsultaWSCliente", "CHAVE", "99888777000199", "PJ", "11222333000181", "SP", "N", "");
            Assert.Equal(0, r["Return"]);
            Assert.Equal("METALURGICA EXEMPLO LTDA", r["razaoSocial"]);
            Assert.Equal("2539-0/01", r["codDescAtivPrinc"]);
            Assert.Equal("13010000", r["cep"]);
            Assert.Equal("ATIVA", r["situacao_Cadastro_Srfb"]);
        }

        [Fact]
        public void ConsultaWSCliente_PF_fills_the_person_by_birth_date()
        {
            // A PF lookup passes no state and finds the person by CPF and birth date.
            var r = HostCall.Run(ProgId, "ConsultaWSCliente", "CHAVE", "99888777000199", "PF", "12345678909", "", "N", "01/02/1980");
            Assert.Equal(0, r["Return"]);
            Assert.Equal("JOAO RECEBEDOR", r["nome"]);
            Assert.Equal("D4E5F6", r["codigo_Consulta_Srfb"]);
        }

        [Theory]
        [InlineData("PJ", "55666777000130", "RJ", "", "CNPJ está baixada")]
        [InlineData("PF", "98765432100", "", "03/04/1975", "CPF está pendente de regularização")]
        public void ConsultaWSCliente_refused_status_returns_10(string pjpf, string documento, string uf, string nascimento, string situacao)
        {
            var r = HostCall.Run(ProgId, "ConsultaWSCliente", "CHAVE", "99888777000199", pjpf, documento, uf, "N", nascimento);
            Assert.Equal(10, r["Return"]);
            // msgRet is built around the status text and keeps a trailing space.
            Assert.Equal("A Situação cadastral do seu " + situacao + ", não será possível carregar os dados. ", r["msgRet"]);
        }

        [Theory]
        [InlineData("SP", 0)]
        [InlineData("RJ", 5)]
        public void ConsultaWSClienteSintegra_finds_the_state_registration(string uf, int expected)
        {
            // The same document and IE are queried with SP and with RJ. On 5, telefone and the
            // Sintegra status come back as empty strings, not null.
            var r = HostCall.Run(ProgId, "ConsultaWSClienteSintegra", "CHAVE", "99888777000199", "PJ", "11222333000181", uf, "244123456119", "S", "N");
            Assert.Equal(expected, r["Return"]);
            Assert.Equal(expected == 0 ? "1932220000" : "", r["telefone"]);
            Assert.Equal(expected == 0 ? "Habilitado" : "", r["situacao_Cadastro_Sintegra"]);
        }
    }
}
