/*
 * Checks the approval lookups and status change of E045LAC03.LAC, calling it through HostCall with
 * a MariaDB connection string, a provider name and a user id. Each test reads Return and outMsgRet
 * from the result and, for writes, the rows left in ACESSO_LIB and LOG_MSG. xUnit builds a new
 * instance for every test, so the constructor runs first each time: it rewrites approval 4501 with
 * its device, user, driver, supplier and company rows and removes parameter 7842. Id 4599 is never
 * inserted and serves as the missing approval.
 */
using Newtonsoft.Json;
using Xunit;

namespace Parts.Tests
{
    // 001 E045LAC: access approvals through the Enterprise Library stand-in against MariaDB (db/02_mimenia_lac.sql).
    public class Part001Tests
    {
        const string Lac = "E045LAC03.LAC";

        public Part001Tests()
        {
            MariaDb.Scalar(@"REPLACE INTO DISPOSITIVO_MOVEL VALUES (4501, '350000000004501', 'Galaxy A10');
                REPLACE INTO USUARIO VALUES (4501, 'Bruno Lima'); REPLACE INTO MOTORISTA VALUES (4501, 'Lima Fretes');
                REPLACE INTO FORNECEDOR VALUES (4501, 'Beta Pecas'); REPLACE INTO EMPRESA VALUES (4501, 'Rota Norte');
                REPLACE INTO ACESSO_LIB (ACESSO_LIB_ID, DISPOSITIVO_MOVEL_ID, USUARIO_ID, MOTORISTA_ID, FORNECEDOR_ID, EMPRESA_ID, TAB_STATUS_ID)
                VALUES (4501, 4501, 4501, 4501, 4501, 4501, 1);
                DELETE FROM TAB_PARAMETRO_SISTEMA WHERE TAB_PARAMETRO_SISTEMA_ID = 7842");
        }

        /// <summary>
        /// The JSON Json.NET gives for approval 4501. The supplier and driver names land in
        /// NomeFantasia, and their other fields stay null.
        /// </summary>
        const string Names = "\"Id\":4501,\"Status\":1,\"Tipo\":null,\"IMEI\":\"350000000004501\",\"Usuario\":{\"Nome\":\"Bruno Lima\"},\"Dispositivo\":{\"Modelo\":\"Galaxy A10\"}," +
            "\"Fornecedor\":{\"Nome\":null,\"NomeFantasia\":\"Beta Pecas\",\"CNPJ\":null,\"CPF\":null,\"IE\":null,\"RG\":null}," +
            "\"Motorista\":{\"Nome\":null,\"NomeFantasia\":\"Lima Fretes\",\"CNPJ\":null,\"CPF\":null,\"IE\":null,\"RG\":null},\"EmpNomeEmpresa\":\"Rota Norte\"";

        [Fact]
        public void ConsultaListaLiberacao_lists_approvals_with_names()
        {
            var r = HostCall.Run(Lac, "ConsultaListaLiberacao", MariaDb.Cs, "SQLSERVER", "5");
            Assert.Null(r["outMsgRet"]);
            Assert.Contains(Names, JsonConvert.SerializeObject(r["Return"]));
        }

        [Fact]
        public void ConsultaLiberacaoId_gives_the_approval_or_a_blank_one_and_a_message()
        {
            // Loaded with ORACLE here and with SQLSERVER in the check after it, both against the
            // same MariaDB. The HashSet keeps one entry only if the two objects are equal by
            // Equals and GetHashCode, so matching JSON alone would not pass.
            var liberacao = HostCall.Run(Lac, "ConsultaLiberacaoId", MariaDb.Cs, "ORACLE", "5", "4501")["Return"];
            Assert.Contains(Names, JsonConvert.SerializeObject(liberacao));
            // The same approval loaded again is the same key.
            Assert.Single(new System.Collections.Generic.HashSet<object> { liberacao, HostCall.Run(Lac, "ConsultaLiberacaoId", MariaDb.Cs, "SQLSERVER", "5", "4501")["Return"] });
            // 4599 has no row, so the lookup gives a blank approval with Id 0, not null, along
            // with the message.
            var r = HostCall.Run(Lac, "ConsultaLiberacaoId", MariaDb.Cs, "SQLSERVER", "5", "4599");
            Assert.Contains("\"Id\":0,", JsonConvert.SerializeObject(r["Return"]));
            Assert.Equal("Não foi possível efetuar a consulta.", r["outMsgRet"]);
        }

        [Fact]
        public void AlterarStatus_changes_the_row_or_logs_the_failure()
        {
            var r = HostCall.Run(Lac, "AlterarStatus", MariaDb.Cs, "SQLSERVER", "5", "4501", "2");
            Assert.Equal(true, r["Return"]);
            Assert.Equal(2, MariaDb.Scalar("SELECT TAB_STATUS_ID FROM ACESSO_LIB WHERE ACESSO_LIB_ID = 4501"));
            // Earlier rows of user 4501 are cleared first, so the log check below reads only the
            // row of this call.
            MariaDb.Scalar("DELETE FROM LOG_MSG WHERE USUARIO_INTERNET_ID = 4501");
            // The third argument is the user the failure is logged under, 4501 here. The missing
            // approval 4599 makes the update touch no row.
            r = HostCall.Run(Lac, "AlterarStatus", MariaDb.Cs, "SQLSERVER", "4501", "4599", "2");
            Assert.Equal(false, r["Return"]);
            Assert.Equal("Não foi possível alterar o status da liberação.", r["outMsgRet"]);
            Assert.StartsWith("Não foi possível alterar o status da liberação. Nenhum registro afetado.",
                (string)MariaDb.Scalar("SELECT MSG01 FROM LOG_MSG WHERE USUARIO_INTERNET_ID = 4501 AND TAB_TIPO_MSG_ID = 1"));
        }

        [Theory]
        [InlineData("S", true)]
        [InlineData("N", false)]
        public void Parameter_7842_adds_the_stack_trace_and_the_log_splits_it(string parametro, bool comPilha)
        {
            // The parameter exists only for this call. It is deleted before the asserts, so a
            // failing assert can't leave it set.
            MariaDb.Scalar("INSERT INTO TAB_PARAMETRO_SISTEMA VALUES (7842, @p0)", parametro);
            var msg = (string)HostCall.Run(Lac, "AlterarStatus", MariaDb.Cs, "SQLSERVER", "1", "4599", "2")["outMsgRet"];
            MariaDb.Scalar("DELETE FROM TAB_PARAMETRO_SISTEMA WHERE TAB_PARAMETRO_SISTEMA_ID = 7842");
            Assert.StartsWith("Não foi possível alterar o status da liberação. Nenhum registro afetado.", msg);
            // In the last check, MSG02 IS NOT NULL gives 1 or 0, and CONCAT_WS with an empty
            // separator joins MSG01 to MSG05 while skipping NULLs. For S the result is 1 followed
            // by the whole message. The highest LOG_MSG_ID picks this call's row.
            Assert.Equal(comPilha, msg.Contains("at E045LAC.BusinessObject.LiberacaoAcessoMobileBO.AlteraStatus"));
            // User 1 gets the whole text back, as logged in 255-character parts (MSG02 on only with the stack trace).
            Assert.Equal((comPilha ? "1" : "0") + msg, MariaDb.Scalar("SELECT CONCAT(MSG02 IS NOT NULL, CONCAT_WS('', MSG01, MSG02, MSG03, MSG04, MSG05)) " +
                "FROM LOG_MSG WHERE USUARIO_INTERNET_ID = 1 ORDER BY LOG_MSG_ID DESC LIMIT 1"));
        }
    }
}
