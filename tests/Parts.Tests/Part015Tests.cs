/*
 * Exercises Mimenia.Common both in-process and through HostCall.Run. It covers pt-BR input
 * validation in SigInfra, text and DBNull conversions in WebHelper and DBHelper, e-mail sending,
 * and object-to-DataSet conversion. It also covers configuration reading, error logging to a file
 * and to the database, and list and grid binding for Web Forms controls. Several tests rely on
 * pt-BR formats, the local SMTP ports and MariaDB tables written by the code under test.
 */
using System;
using System.Collections;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Web.UI;
using System.Web.UI.WebControls;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Mimenia.Common;
using Mimenia.Common.ExceptionHelper;
using Xunit;

namespace Parts.Tests
{
    public class Part015Tests
    {
        /// <summary>
        /// Each row gives the expected Return and msgRet, the method, then its arguments: label,
        /// value, minimum, maximum and a trailing S. ConsistirRangeData takes two dates, two bounds
        /// and a maximum day span. The first to the last day of a 31-day month is 30 days apart, so
        /// a span of 30 passes and 29 fails. A passing range check returns an empty message rather
        /// than null.
        /// </summary>
        [Theory]
        [InlineData(true, null, "ConsistirString", "Nome", "João", "3", "10", "S")]
        [InlineData(false, "Preencha Nome", "ConsistirString", "Nome", "", "3", "10", "S")]
        [InlineData(false, "Preencha Nome com, no mínimo, 3 caracteres.", "ConsistirString", "Nome", "Jo", "3", "10", "S")]
        [InlineData(false, "Preencha Nome com, no máximo, 10 caracteres.", "ConsistirString", "Nome", "João da Silva", "3", "10", "S")]
        [InlineData(true, null, "ConsistirInteiro", "Qtde", "15", "1", "100", "S")]
        [InlineData(false, "O campo Qtde não permite a digitação de números com casas decimais(,)", "ConsistirInteiro", "Qtde", "1,5", "1", "100", "S")]
        [InlineData(false, "Preencha  Qtde com valor numérico.", "ConsistirInteiro", "Qtde", "abc", "1", "100", "S")]
        [InlineData(false, "Qtde deve ser igual ou menor que 100", "ConsistirInteiro", "Qtde", "150", "1", "100", "S")]
        [InlineData(true, null, "ConsistirNumero", "Valor", "12,5", "1", "100", "S")]
        [InlineData(false, "O campo Valor não permite a digitação de números com uso de separador de milhar(.)", "ConsistirNumero", "Valor", "1.234,56", "1", "100", "S")]
        [InlineData(true, null, "ConsistirData", "Emissao", "13/01/2010", "01/01/2010", "31/12/2010", "S")]
        [InlineData(false, "Preencha Emissao com uma data válida, com 10 dígitos, no formato dd/mm/aaaa (Exemplo: 13/01/2010)", "ConsistirData", "Emissao", "31/02/2010", "", "", "S")]
        [InlineData(false, "O campo Emissao(13/01/2011) não deve ser maior que 31/12/2010.", "ConsistirData", "Emissao", "13/01/2011", "01/01/2010", "31/12/2010", "S")]
        [InlineData(false, "O campo Emissao deve possuir um ano entre 1900 e 2999.", "ConsistirData", "Emissao", "13/01/1899", "", "", "S")]
        [InlineData(true, "", "ConsistirRangeData", "Periodo", "01/01/2010", "31/01/2010", "", "", "30", "S")]
        [InlineData(false, "Periodo: diferença entre datas não pode ser superior a 29 dias.", "ConsistirRangeData", "Periodo", "01/01/2010", "31/01/2010", "", "", "29", "S")]
        [InlineData(false, "Periodo: a data final (01/01/2010) não pode ser menor que a data inicial (31/01/2010).", "ConsistirRangeData", "Periodo", "31/01/2010", "01/01/2010", "", "", "0", "S")]
        [InlineData(true, null, "ConsistirHora", "Saida", "08:30", "08:00", "17:30", "S")]
        [InlineData(false, "Preencha Saida com uma hora válida, com 5 dígitos, no formato hh:mm (Exemplo: 08:30)", "ConsistirHora", "Saida", "8:30", "", "", "S")]
        [InlineData(false, "O campo Saida deve possuir uma hora entre 0 e 23.", "ConsistirHora", "Saida", "24:00", "", "", "S")]
        [InlineData(false, "O campo Saida(17:45) não deve ser maior que 17:30.", "ConsistirHora", "Saida", "17:45", "08:00", "17:30", "S")]
        [InlineData(false, "O campo Saida(07:59) não deve ser menor que 08:00.", "ConsistirHora", "Saida", "07:59", "08:00", "17:30", "S")]
        public void SigInfra_consists_pt_BR_input(bool esperado, string mensagem, string metodo, params string[] args)
        {
            var result = HostCall.Run("Mimenia.Common.SigInfra", metodo, args);
            Assert.Equal(esperado, result["Return"]);
            Assert.Equal(mensagem, result["msgRet"]);
        }

        [Theory]
        [InlineData("Mimenia.Common.WebHelper", "ToInt32", 0, "Qtde", "")]
        [InlineData("Mimenia.Common.WebHelper", "ToDecimal", 1234.56, "Valor", "1.234,56")]
        [InlineData("Mimenia.Common.WebHelper", "Null", "", "01/01/0001 00:00:00")]
        [InlineData("Mimenia.Common.WebHelper", "Null", "13/01/2010", "13/01/2010 10:20:00")]
        [InlineData("Mimenia.Common.WebHelper", "Null", "13/01/2010 10:20", "13/01/2010 10:20:00", "dd/MM/yyyy HH:mm")]
        [InlineData("Mimenia.Common.DBHelper", "ToDecimal", 1234.56, "1234,56")]
        public void Conversions_from_host_text(string classe, string metodo, object esperado, params string[] args)
        {
            object valor = HostCall.Run(classe, metodo, args)["Return"];
            // Both sides are compared as invariant text, so a double 1234.56 matches a decimal
            // result and 0 matches an int.
            Assert.Equal(System.Convert.ToString(esperado, CultureInfo.InvariantCulture), System.Convert.ToString(valor, CultureInfo.InvariantCulture));
        }

        [Fact]
        public void Conversions_of_DBNull_empty_and_display_formats()
        {
            // pt-BR makes the display formats below use a comma as the decimal separator.
            CultureInfo.CurrentCulture = new CultureInfo("pt-BR");
            Assert.Equal(0, DBHelper.ToInt32(DBNull.Value));
            Assert.Equal(0M, DBHelper.ToDecimal(DBNull.Value));
            Assert.Equal(DateTime.MinValue, DBHelper.ToDateTime(DBNull.Value));
            Assert.Equal("", DBHelper.ToString(DBNull.Value));
            Assert.Equal(0M, DBHelper<decimal>.Null(DBNull.Value));
            Assert.Equal("", DBHelper<string>.Null(DBNull.Value));
            Assert.Equal(7, DBHelper<int>.Null(7));
            Assert.False(DBHelper<bool>.Null(DBNull.Value));
            // Null maps zero, empty text and DateTime.MinValue to null, the reverse direction of
            // the conversions above.
            Assert.Null(DBHelper.Null(0));
            Assert.Null(DBHelper.Null(""));
            Assert.Null(DBHelper.Null(DateTime.MinValue));
            // Zero formats as empty text. 1234.5 with 2 decimals gives "1234,50", with no
            // thousands separator.
            Assert.Equal("", WebHelper.Null(0M, 2));
            Assert.Equal("1234,50", WebHelper.Null(1234.5M, 2));
            Assert.Equal("1,5", WebHelper.Null(1.5));
            // Text that is not an integer throws, with the field label in the message.
            Assert.Equal("O valor informado no campo Qtde é inválido", Assert.Throws<Exception>(() => WebHelper.ToInt32("Qtde", "4x")).Message);
        }

        /// <summary>
        /// The outcome lands in the private static mailSent field. The loop polls it every 100 ms,
        /// at most 100 times or about 10 s, until it leaves Enviando.
        /// </summary>
        static StatusEnvio EnviarEmail(string assunto, string porta, string anexo)
        {
            HostCall.Run("Mimenia.Common.EmailHelper", "EnviarEmail", "origem@teste.local", "[\"destino@teste.local\"]", "[]", "[]",
                assunto, "Corpo", "false", "", "", "false", "127.0.0.1", porta, "[\"" + anexo + "\"]");
            var status = typeof(EmailHelper).GetField("mailSent", BindingFlags.NonPublic | BindingFlags.Static);
            for (int i = 0; i < 100 && (StatusEnvio)status.GetValue(null) == StatusEnvio.Enviando; i++)
                Thread.Sleep(100);
            return (StatusEnvio)status.GetValue(null);
        }

        [Fact]
        public void EnviarEmail_delivers_attachment_or_fails_on_refusing_server()
        {
            string anexo = Path.Combine(Path.GetTempPath(), "anexo015.txt");
            File.WriteAllText(anexo, "conteudo do anexo");
            string assunto = "Teste 015 " + Guid.NewGuid();
            // The server on port 2525 accepts the message and stores it under the backoffice-smtp
            // new folder. The Guid in the subject singles out this message there.
            Assert.Equal(StatusEnvio.Enviado, EnviarEmail(assunto, "2525", anexo));
            string recebido = Directory.GetFiles(Path.Combine(Path.GetTempPath(), "backoffice-smtp", "new"))
                .Select(File.ReadAllText).Single(m => m.Contains(assunto));
            Assert.Contains("attachment; filename=anexo015.txt", recebido);
            // Port 2524 refuses the connection, and the failure is logged exactly once to LOG_MSG
            // with the subject in its text.
            Assert.Equal(StatusEnvio.Falha, EnviarEmail(assunto, "2524", anexo));
            Assert.Equal(1L, MariaDb.Scalar("SELECT COUNT(*) FROM LOG_MSG WHERE MSG01 LIKE @p0", "Falha no envio de e-mail (" + assunto + ") com a descrição: %"));
        }

        public class Item
        {
            public int Codigo { get; set; }
            public decimal Valor { get; set; }
        }

        /// <summary>
        /// Nests an Item so the conversion can be checked for flattening one level.
        /// </summary>
        public class Pedido
        {
            public int Id { get; set; }
            public DateTime Data { get; set; }
            public Item Item { get; set; }
            public string Obs { get; set; }
        }

        [Fact]
        public void ObjectToDataSet_converts_list_with_nested_object()
        {
            var pedidos = new[] { new Pedido { Id = 1, Data = new DateTime(2010, 1, 13), Item = new Item { Codigo = 7, Valor = 2.5M }, Obs = "urgente" },
                                  new Pedido { Id = 2, Obs = "sem item" } };
            // Passing both types flattens Item into the row, with each column named property plus
            // type. Pedido's own scalar columns come first, and the nested property itself yields
            // no column.
            DataTable dt = ObjectToDataSetHelper.Convert(pedidos, new ArrayList { typeof(Pedido), typeof(Item) }).Tables[0];
            Assert.Equal(new[] { "IdPedido", "DataPedido", "ObsPedido", "CodigoItem", "ValorItem" }, dt.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
            Assert.Equal(new object[] { 1, new DateTime(2010, 1, 13), "urgente", 7, 2.5M }, dt.Rows[0].ItemArray);
            // The default Data, which is DateTime.MinValue, and the null Item both become DBNull.
            Assert.Equal(new object[] { 2, DBNull.Value, "sem item", DBNull.Value, DBNull.Value }, dt.Rows[1].ItemArray);
            // With a single type no suffix is added and the nested Item property is left out.
            Assert.Equal(new[] { "Id", "Data", "Obs" }, ObjectToDataSetHelper.Convert(pedidos, typeof(Pedido)).Tables[0].Columns.Cast<DataColumn>().Select(c => c.ColumnName));
        }

        [Theory]
        [InlineData("BackOffice", "Mimenia.Common.ApplicationName")]
        [InlineData("Homologacao", "MimeniaCommon", "Ambiente")]
        public void SettingsReader_reads_host_config(string esperado, params string[] args)
        {
            // One argument reads a plain key, and two arguments read a key inside a named section.
            Assert.Equal(esperado, HostCall.Run("Mimenia.Common.SettingsReader", "GetKeyValue", args)["Return"]);
        }

        [Theory]
        [InlineData("Problemas com o arquivo de configuração!, chave : Inexistente!", "Inexistente")]
        [InlineData("Seção 'Inexistente' não existe no arquivo de configuração!", "Inexistente", "Ambiente")]
        public void SettingsReader_throws_what_is_missing(string mensagem, params string[] args)
        {
            // The message names whichever is missing, the key or the section.
            Assert.Equal(mensagem, Assert.Throws<MimeniaConfigException>(() => HostCall.Run("Mimenia.Common.SettingsReader", "GetKeyValue", args)).Message);
        }

        [Fact]
        public void SettingsReader_reads_section_keys()
        {
            // The section name plus a JSON list of keys gives a SortedList keyed by name.
            var lista = (SortedList)HostCall.Run("Mimenia.Common.SettingsReader", "GetCollectionValue", "MimeniaCommon", "[\"Ambiente\",\"Servidor\"]")["Return"];
            Assert.Equal("127.0.0.1", lista["Servidor"]);
        }

        [Fact]
        public void LogHelper_SalvaErroLog_appends_to_file()
        {
            string arquivo = Path.Combine(Path.GetTempPath(), "erro015-" + Guid.NewGuid() + ".txt");
            // The same file is appended to, so both messages are present.
            LogHelper.SalvaErroLog(new Exception("falha um"), arquivo);
            LogHelper.SalvaErroLog(new Exception("falha dois"), arquivo);
            string texto = File.ReadAllText(arquivo);
            Assert.Contains("+Erro: falha um", texto);
            Assert.Contains("+Erro: falha dois", texto);
            // With no path set and none passed, SalvaErroLog returns false instead of writing.
            LogHelper.PathFileLog = null;
            Assert.False(LogHelper.SalvaErroLog(new Exception("sem arquivo")));
        }

        [Fact]
        public void SigLogException_builds_user_and_admin_messages_and_logs()
        {
            string erro = "falha " + Guid.NewGuid();
            SigLogException usuario = null, admin = null;
            try { throw new InvalidOperationException(erro); }
            catch (Exception ex)
            {
                // The boolean picks the admin form, which adds the object, method, error and
                // calling method name to the user text.
                usuario = new SigLogException(false, "Pedido", "Gravar", "Não foi possível gravar o pedido", ex);
                admin = new SigLogException(true, "Pedido", "Gravar", "Não foi possível gravar o pedido", ex);
            }
            Assert.Equal("BackOffice - Não foi possível gravar o pedido", usuario.MensagemUsuario);
            // The calling method is this test itself. StartsWith stops at its name because the
            // text that follows is not fixed.
            Assert.StartsWith("BackOffice - Não foi possível gravar o pedido - Objeto: Pedido - Método: Gravar - Erro: " + erro + " - MethodName: SigLogException_builds", admin.MensagemUsuario);
            // Reads back with the default database configured for Enterprise Library.
            Database db = DatabaseFactory.CreateDatabase();
            var cmd = db.GetSqlStringCommand("SELECT TAB_TIPO_MSG_ID FROM LOG_MSG WHERE MSG01 LIKE @m");
            db.AddInParameter(cmd, "@m", DbType.String, "%" + erro + "%");
            // Two rows of type Erro are expected, one for each SigLogException built above.
            Assert.Equal(2, db.ExecuteDataSet(cmd).Tables[0].Rows.Cast<DataRow>().Count(r => System.Convert.ToInt32(r[0]) == (int)TipoMsg.Erro));
        }

        [Fact]
        public void MontaDropDownList_fills_list_from_table()
        {
            var lista = new DropDownList();
            // The filter ID < 4 leaves three states, sorted by name and preceded by a "..." item
            // with value 0.
            new WebHelper().MontaDropDownList(ref lista, "TAB_UF", "UF_NOME", "TAB_UF_ID", "TAB_UF_ID < 4");
            Assert.Equal(new[] { "...:0", "Bahia:2", "Paraná:3", "São Paulo:1" }, lista.Items.Cast<ListItem>().Select(i => i.Text + ":" + i.Value));
        }

        // Under the runner's AppDomain a real GridView bind swaps in Mono's web configuration for the rest of the run; this grid skips the select.
        class Grade : GridView
        {
            protected override void PerformSelect() { }
        }

        [Fact]
        public void SortedDataSource_sorts_and_keeps_sort_in_StateBag()
        {
            var dt = new DataTable();
            dt.Columns.Add("Nome");
            dt.Rows.Add("Bruno"); dt.Rows.Add("Ana"); dt.Rows.Add("Carla");
            var ds = new DataSet();
            ds.Tables.Add(dt);
            var viewState = new StateBag();
            var grid = new Grade();
            // Stores the DataSet in the StateBag so that later sort calls can find it.
            SortedDataSourceHelper.SetSortedDataSet(ds, viewState);
            // The assertions expect the stored direction to toggle on each call, whatever
            // direction the event carries. The first sort gives ascending order and binds the
            // grid, and the second gives descending order and leaves Descending in the StateBag.
            Assert.True(SortedDataSourceHelper.SortingGridView(grid, new GridViewSortEventArgs("Nome", SortDirection.Descending), viewState));
            Assert.Equal("Ana", SortedDataSourceHelper.GetSortedDataViewHistory(ds, viewState)[0]["Nome"]);
            Assert.Equal("Ana", ((DataView)grid.DataSource)[0]["Nome"]);
            Assert.True(SortedDataSourceHelper.SortingGridView(grid, new GridViewSortEventArgs("Nome", SortDirection.Ascending), viewState));
            Assert.Equal(SortDirection.Descending, viewState["SortDirection"]);
            Assert.Equal("Carla", SortedDataSourceHelper.GetSortedDataViewHistory(ds, viewState)[0]["Nome"]);
        }
    }
}
