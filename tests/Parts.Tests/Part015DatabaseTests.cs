/*
 * Runs the Mimenia.Common parameter and logging helpers by type name through HostCall.Run against
 * the MariaDB backoffice database. MariaDb.Scalar arranges rows and reads results. Each writing
 * test tags its row with a fresh Guid, so the check finds only that row whatever earlier runs left
 * behind.
 */
using System;
using System.Linq;
using MySqlConnector;
using Newtonsoft.Json;
using Mimenia.Common;
using Xunit;

namespace Parts.Tests
{
    /// <summary>Arranges and reads rows of the tests' MariaDB (the connection string host/App.config names).</summary>
    static class MariaDb
    {
        public const string Cs = "Server=127.0.0.1;Port=3306;Database=backoffice;User ID=backoffice;Password=backoffice";

        public static object Scalar(string sql, params object[] values)
        {
            using (var cn = new MySqlConnection(Cs))
            {
                cn.Open();
                var cmd = new MySqlCommand(sql, cn);
                for (int i = 0; i < values.Length; i++)
                    cmd.Parameters.AddWithValue("@p" + i, values[i]);
                return cmd.ExecuteScalar();
            }
        }
    }

    // 015's database jobs, called by type name as the host does, against MariaDB (db/02_mimenia_lac.sql).
    public class Part015DatabaseTests
    {
        [Fact]
        public void ConsultarParametro_reads_the_parameter()
        {
            // REPLACE keeps the arrange step repeatable when row 4599 already exists.
            MariaDb.Scalar("REPLACE INTO TAB_PARAMETRO_SISTEMA VALUES (4599, 'VALOR')");
            Assert.Equal("VALOR", HostCall.Run("Mimenia.Common.ParametroHelper", "ConsultarParametro", "4599")["Return"]);
        }

        [Fact]
        public void GravarLogMsg_writes_the_messages()
        {
            string msg = Guid.NewGuid().ToString();
            // Inputs go in as a name-to-value dictionary here, ahead of the method name, instead
            // of as positional arguments.
            HostCall.Run("Mimenia.Common.LogMsgHelper",
                new System.Collections.Generic.Dictionary<string, string> { ["TipoMsg"] = "Consistencia", ["UsuarioId"] = "15", ["Mensagem01"] = msg, ["Mensagem02"] = "parte 2" },
                "GravarLogMsg");
            // TipoMsg "Consistencia" is expected to be stored as type 2.
            Assert.Equal("2|15|parte 2", MariaDb.Scalar("SELECT CONCAT_WS('|', TAB_TIPO_MSG_ID, USUARIO_INTERNET_ID, MSG02) FROM LOG_MSG WHERE MSG01 = @p0", msg));
        }

        /// <summary>
        /// S also writes the message to LOG_MSG and N does not. COUNT(*) comes back as a long,
        /// hence 1L and 0L.
        /// </summary>
        [Theory]
        [InlineData("S", 1L)]
        [InlineData("N", 0L)]
        public void GravarLogExecucao_writes_the_run_and_with_flag_the_message(string flag, long inLogMsg)
        {
            string msg = Guid.NewGuid().ToString();
            HostCall.Run("Mimenia.Common.LogExecucaoHelper",
                new System.Collections.Generic.Dictionary<string, string> { ["NomeBatch"] = "BATCH015", ["FuncaoId"] = "300", ["Mensagem"] = msg, ["TabTipoMsgId"] = "2", ["FlagLogarErro"] = flag },
                "GravarLogExecucao");
            Assert.Equal("BATCH015|300", MariaDb.Scalar("SELECT CONCAT_WS('|', NOME_BATCH, FUNCAO_ID) FROM LOG_EXECUCAO WHERE MENSAGEM = @p0", msg));
            Assert.Equal(inLogMsg, MariaDb.Scalar("SELECT COUNT(*) FROM LOG_MSG WHERE MSG01 = @p0", msg));
        }

        /// <summary>
        /// An empty connection argument leaves the helper on its default connection. The other row
        /// names the same database explicitly, so both rows land in the same table.
        /// </summary>
        [Theory]
        [InlineData("")]
        [InlineData(MariaDb.Cs)]
        public void GravarLogAdmFrete_writes_the_log_through_default_or_given_connection(string conexao)
        {
            string msg = Guid.NewGuid().ToString();
            // The two "null" values are passed as literal text in their positions.
            HostCall.Run("Mimenia.Common.LogAdmFreteHelper", "GravarLogAdmFrete", "3", msg, "55", "12", "4", "null", "null", conexao, "ORACLE", "7");
            Assert.Equal("3|55|12|4", MariaDb.Scalar("SELECT CONCAT_WS('|', TAB_TIPO_ADM_FRETE_ID, REGISTRO_ID, TABELA_SISTEMA_ID, TAB_METODO_ADM_FRETE_ID) FROM LOG_ADM_FRETE WHERE MENSAGEM = @p0", msg));
        }

        [Fact]
        public void LogApplicationError_writes_the_base_exception()
        {
            string msg = Guid.NewGuid().ToString();
            // The exception is handed over as JSON. The logged text is the innermost exception's
            // type name followed by its message.
            string e = JsonConvert.SerializeObject(new Exception("fora", new InvalidOperationException(msg)));
            HostCall.Run("Mimenia.Common.LogExceptionHelper", "LogApplicationError", e, "teste");
            Assert.Equal("BackOffice", MariaDb.Scalar("SELECT APP_NAME FROM LOG_ERRO_APLICACAO WHERE MSG_ERRO = @p0", "System.InvalidOperationException: " + msg));
        }

        [Fact]
        public void LogGerador_finds_reads_and_closes_the_waiting_job()
        {
            const string helper = "Mimenia.Common.LogGeradorHelper";
            // TXT_QUERY holds values separated by double underscores, which LerTxtQuery splits
            // into three parts. Status 1 is what lets BuscarLogGerador find the job.
            MariaDb.Scalar("REPLACE INTO LOG_GERADOR (LOG_GERADOR_ID, FUNCAO_ID, TAB_STATUS_JOB_ID, TXT_QUERY) VALUES (4590, 4590, 1, '2024__SP__01/03/2024')");
            Assert.Equal(4590, HostCall.Run(helper, "BuscarLogGerador", "4590")["Return"]);
            Assert.Equal(new[] { "2024", "SP", "01/03/2024" }, ((Array)HostCall.Run(helper, "LerTxtQuery", "4590")["Return"]).Cast<string>());
            // A pool of two connections: the update's own and the procedure's, each given back.
            LogGeradorHelper.DatabaseSettings = new DatabaseSettings { ConnectionString = MariaDb.Cs + ";Maximum Pool Size=2;Connection Timeout=3" };
            try
            {
                // Two calls run in a row on a two-connection pool. A connection kept by the first
                // call would make the second wait for the pool and fail after the 3-second
                // timeout.
                HostCall.Run(helper, "AtualizaLogGerador", "4590", "PROCESSANDO");
                HostCall.Run(helper, "AtualizaLogGerador", "4590", "OK");
            }
            finally { LogGeradorHelper.DatabaseSettings = null; }
            // After the OK update the status is 4, and BuscarLogGerador no longer finds the job,
            // returning 0.
            Assert.Equal(4, MariaDb.Scalar("SELECT TAB_STATUS_JOB_ID FROM LOG_GERADOR WHERE LOG_GERADOR_ID = 4590"));
            Assert.Equal(0, HostCall.Run(helper, "BuscarLogGerador", "4590")["Return"]);
        }
    }
}
