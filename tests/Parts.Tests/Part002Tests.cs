/*
 * Tests E047CCE09.CCE with the System.Data.OracleClient provider name while its connection string
 * reaches MariaDB. The tests cover the CT-e header, its authorized XML, the text of one layout
 * field, the layout's field list and the change of a value inside the XML. Objects in Return are
 * turned into JObject or JArray so fields are read by name. Several fields are then joined with |
 * so one assertion compares them all.
 */
using System;
using System.Linq;
using Newtonsoft.Json.Linq;
using Xunit;

namespace Parts.Tests
{
    // 002 (E047CCE09.CCE) on its Oracle path, against MariaDB (db/03_cce.sql: CT-e 1, and 2 for corrections).
    public class Part002Tests
    {
        const string Cce = "E047CCE09.CCE", Provider = "System.Data.OracleClient";
        const string Cs = "Server=127.0.0.1;Port=3306;Database=backoffice;User ID=backoffice;Password=backoffice";

        [Fact]
        public void ConsultaDocumento_reads_the_header()
        {
            var r = HostCall.Run(Cce, "ConsultaDocumento", Cs, Provider, "1", "1");

            var doc = JObject.FromObject(r["Return"]);
            Assert.Null(r["outMsgRet"]);
            // Seven header fields in one string. A field that came back missing would join as an
            // empty piece between two bars.
            Assert.Equal("1234|1|35230512345678000190570010000012341000012345|aquav|3|10/05/2023|2",
                string.Join("|", doc["Numero"], doc["Serie"], doc["ChaveCTE"], doc["InfModal"], doc["Modal"], doc["DataEmissaoStr"], doc["TipoAmbienteSefaz"]));
            Assert.Equal("Santos|Manaus|Remetente Ltda|Destinatario Ltda",
                string.Join("|", doc["PortoOrigem"], doc["PortoDestino"], doc["Remetente"], doc["Destinatario"]));
            Assert.Equal("http://127.0.0.1/dacte/35230512345678000190570010000012341000012345.pdf", (string)doc["Dacte"]);
        }

        [Fact]
        public void ConsultaXmlAutorizacao_returns_the_authorized_xml()
        {
            var r = HostCall.Run(Cce, "ConsultaXmlAutorizacao", Cs, Provider, "1", "1");

            Assert.Contains("<chCTe>35230512345678000190570010000012341000012345</chCTe>", (string)r["Return"]);
        }

        /// <summary>
        /// Layout 1 is a plain field. Layout 2 is a group whose children come back as one titled
        /// line each. Layout 8 with index 2 picks one occurrence of the repeated detCont group.
        /// </summary>
        [Theory]
        [InlineData(1, 0, "compl|xObs|Observações Gerais|Carga paletizada")]
        [InlineData(2, 0, "rem|enderReme|Endereço do Remetente|Logradouro: Rua das Flores;Número: 10;Município: Santos;")]
        [InlineData(8, 2, "aquav|detCont|Contêineres|Número do Contêiner: ABCU7654321;")]
        public void ConsultaTextoXmlAutorizacao_reads_the_field_or_its_children(int leiauteId, int indice, string expected)
        {
            var r = HostCall.Run(Cce, "ConsultaTextoXmlAutorizacao", Cs, Provider, "1", "1", leiauteId.ToString(), indice.ToString());

            var texto = JObject.FromObject(r["Return"]);
            Assert.Null(r["outMsgRet"]);
            // Group content spans several lines, so line breaks become ; to fit the expected
            // string. The enderReme case ends in ; because its content ends in a line break too.
            Assert.Equal(expected, string.Join("|", texto["TagGrupo"], texto["TagCampo"], texto["Titulo"], texto["Conteudo"]).Replace(Environment.NewLine, ";"));
        }

        [Fact]
        public void ConsultaTextoXmlAutorizacao_of_an_unknown_field_tells_the_layout_failed()
        {
            // Field 999 is not in the layout, so the call fails with the layout message.
            var r = HostCall.Run(Cce, "ConsultaTextoXmlAutorizacao", Cs, Provider, "2", "1", "999", "0");

            Assert.Equal("Não foi possível consultar os dados do leiaute.", r["outMsgRet"]);
        }

        [Fact]
        public void ConsultaDadosLeiaute_lists_the_fields_of_the_modal()
        {
            var r = HostCall.Run(Cce, "ConsultaDadosLeiaute", Cs, Provider, "1", "aquav");

            var campos = JArray.FromObject(r["Return"]);
            // The fields of compl and rem come before those of aquav, in this order. Only detCont,
            // the group that occurs more than once, is marked as needing an index.
            Assert.Equal("xObs,enderReme,xLgr,nro,xBairro,xMun,xNavio,detCont,nCont", string.Join(",", campos.Select(c => c["Elemento"])));
            Assert.Equal(new[] { "detCont" }, campos.Where(c => (bool)c["UseIndex"]).Select(c => (string)c["Elemento"]));
        }

        [Fact]
        public void AlteraNovoValor_returns_the_changed_xml()
        {
            // nroItemAlterado 2 points at the second detCont. The check below expects that one's
            // nCont replaced and the first left as it was.
            var r = HostCall.Run(Cce, "AlteraNovoValor", Cs, Provider, "1", "2",
                "{\"grupoAlterado\":\"detCont\",\"campoAlterado\":\"nCont\",\"valorAlterado\":\"ZZZU0000001\",\"nroItemAlterado\":2}", "0", "0", "0");

            Assert.Null(r["outMsgRet"]);
            Assert.Contains("<detCont><nCont>ABCU1234567</nCont></detCont><detCont><nCont>ZZZU0000001</nCont></detCont>", (string)r["Return"]);
        }

        [Fact]
        public void AlteraNovoValor_escapes_the_value_and_keeps_the_xml_when_no_field_is_named()
        {
            // The first call sets a value holding & and <. The second names no campoAlterado, and
            // the read-back still finding the first value shows that call changed nothing. The
            // stored XML keeps the value escaped, while Conteudo gives it unescaped.
            HostCall.Run(Cce, "AlteraNovoValor", Cs, Provider, "1", "2", "{\"grupoAlterado\":\"compl\",\"campoAlterado\":\"xObs\",\"valorAlterado\":\"Silva & Filhos <Ltda>\"}", "0", "0", "0");
            HostCall.Run(Cce, "AlteraNovoValor", Cs, Provider, "1", "2", "{\"grupoAlterado\":\"compl\",\"valorAlterado\":\"x\"}", "0", "0", "0");

            var texto = JObject.FromObject(HostCall.Run(Cce, "ConsultaTextoXmlAutorizacao", Cs, Provider, "1", "2", "1", "0")["Return"]);
            Assert.Equal("Silva & Filhos <Ltda>", (string)texto["Conteudo"]);
            Assert.Contains("<xObs>Silva &amp; Filhos &lt;Ltda&gt;</xObs>", (string)HostCall.Run(Cce, "ConsultaXmlAutorizacao", Cs, Provider, "1", "2")["Return"]);
        }

        [Fact]
        public void ConvertToJSON_gives_the_array_values()
        {
            // Takes only the JSON text, with no connection. Each element's ToString gives its JSON
            // form, so the string keeps its quotes.
            var r = HostCall.Run(Cce, "ConvertToJSON", "[\"a\",1]");

            Assert.Equal(new[] { "\"a\"", "1" }, ((object[])r["Return"]).Select(v => v.ToString()));
        }

        [Theory]
        [InlineData("", 0)]
        [InlineData("erro", 10)]
        public void ConsultaCTE_answers_from_the_message_passed_in(string mensagem, int expected)
        {
            // An empty message gives 0, and the text erro gives 10.
            Assert.Equal(expected, HostCall.Run(Cce, "ConsultaCTE", Cs, Provider, "1", "1", "", mensagem)["Return"]);
        }
    }
}
