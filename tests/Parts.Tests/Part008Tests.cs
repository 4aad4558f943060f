/*
 * Exercises the search and parameter methods of ECRGERNET.GER through HostCall.Run against MariaDB
 * reached by ODBC. Each test passes the method's inputs as positional strings and reads named
 * outputs such as Return, msgRet, arrNomeCampo and arrNomeCampoId from the returned dictionary.
 * Return 0 is the success code the tests expect, and 10 is the code for an empty result or a
 * failure, with the reason in msgRet. Grid outputs go through Flat before they are compared.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Xunit;

namespace Parts.Tests
{
    public class Part008Tests
    {
        const string Odbc = "Driver={MariaDB Unicode};Server=127.0.0.1;Port=3306;Database=backoffice;Uid=backoffice;Pwd=backoffice";
        /// <summary>
        /// All three strings reach the same database. Oracle and Mssql add an InitStmt that puts
        /// the session in that MariaDB sql_mode, so SQL built for the ORACLE or SQLSERVER dialect
        /// arguments can run here.
        /// </summary>
        const string Oracle = Odbc + ";InitStmt=SET sql_mode=ORACLE", Mssql = Odbc + ";InitStmt=SET sql_mode=MSSQL";

        /// <summary>
        /// Every call targets the same ProgId, and the params array becomes the method's arguments
        /// in order.
        /// </summary>
        static Dictionary<string, object> Ger(string method, params string[] args) => HostCall.Run("ECRGERNET.GER", method, args);
        /// <summary>
        /// Array enumeration walks every element in row-major order, so a two-dimensional grid
        /// flattens into its rows laid end to end. That is why a one-row grid compares as a flat
        /// three-item list.
        /// </summary>
        static object[] Flat(object grid) => ((Array)grid).Cast<object>().ToArray();

        [Fact]
        public void gBusca_Geral_finds_clients_by_prefix()
        {
            // The last argument is the typed search text. Lowercase text matches uppercase names,
            // and the expected IDs 2 then 1 show the rows sorted by name, not by ID.
            var r = Ger("gBusca_Geral", Oracle, "1", "7", "ORACLE", "BO", "VCLIENTE", "NOME", "PESSOA_ID", "", "", "acme");
            Assert.Equal(0, r["Return"]);
            Assert.Equal(new object[] { "ACME LOGISTICA", "ACME TRANSPORTES" }, r["arrNomeCampo"]);
            Assert.Equal(new object[] { 2, 1 }, r["arrNomeCampoId"]);
            // qtdeOcorr comes back as text, not as an int.
            Assert.Equal("2", r["qtdeOcorr"]);
        }

        [Fact]
        public void gBusca_Geral2_quotes_names_for_sqlserver()
        {
            // Uses the SQLSERVER dialect over the MSSQL-mode connection. Even a one-letter search
            // text yields exactly one row from this table.
            var r = Ger("gBusca_Geral2", Mssql, "1", "7", "SQLSERVER", "BO", "PARTICUL_FUNCAO", "DESCRICAO", "PARTICUL_FUNCAO_ID", "", "", "c", "");
            Assert.Equal(new object[] { "CANCELA CTE" }, r["arrNomeCampo"]);
            Assert.Equal(new object[] { 20 }, r["arrNomeCampoId"]);
        }

        [Fact]
        public void gBusca_Geral_Novo_finds_the_exact_name()
        {
            // This variant takes one more trailing argument. When the full name is typed, only the
            // exact match comes back, whereas the prefix search found two rows.
            var r = Ger("gBusca_Geral_Novo", Oracle, "1", "7", "ORACLE", "BO", "VCLIENTE", "NOME", "PESSOA_ID", "", "", "acme logistica", "");
            Assert.Equal(new object[] { "ACME LOGISTICA" }, r["arrNomeCampo"]);
            Assert.Equal(new object[] { 2 }, r["arrNomeCampoId"]);
        }

        [Fact]
        public void gBusca_Geral_Titulo_gives_columns_and_grid()
        {
            // The final argument is a field label. arrNomeCampo then holds column names and
            // arrNomeCampoId holds the row, with the ID carried as text in the second column.
            var r = Ger("gBusca_Geral_Titulo", Oracle, "1", "7", "ORACLE", "BO", "VCLIENTE", "NOME", "PESSOA_ID", "", "", "acme transportes", "Nome");
            Assert.Equal(new object[] { "NOME", "PESSOA_ID", "CGC_CPF" }, r["arrNomeCampo"]);
            Assert.Equal(new object[] { "ACME TRANSPORTES", "1", "11222333000181" }, Flat(r["arrNomeCampoId"]));
        }

        /// <summary>
        /// Argument 8 is the filter clause. Each row leaves it open with a single ID so the test
        /// body can append more values and close the list.
        /// </summary>
        [Theory]
        [InlineData("gBusca_Geral", "ACME TRANSPORTES", new[] { Oracle, "1", "7", "ORACLE", "BO", "VCLIENTE", "NOME", "PESSOA_ID", "PESSOA_ID IN (1", "", "acme" })]
        [InlineData("gBusca_Geral2", "CANCELA CTE", new[] { Mssql, "1", "7", "SQLSERVER", "BO", "PARTICUL_FUNCAO", "DESCRICAO", "PARTICUL_FUNCAO_ID", "PARTICUL_FUNCAO_ID IN (20", "", "c", "" })]
        [InlineData("gBusca_Geral_Novo", "ACME LOGISTICA", new[] { Oracle, "1", "7", "ORACLE", "BO", "VCLIENTE", "NOME", "PESSOA_ID", "PESSOA_ID IN (2", "", "acme logistica", "" })]
        [InlineData("gBusca_Geral_Titulo", "ACME TRANSPORTES", new[] { Oracle, "1", "7", "ORACLE", "BO", "VCLIENTE", "NOME", "PESSOA_ID", "PESSOA_ID IN (1", "", "acme transportes", "Nome" })]
        public void Filter_longer_than_255_characters_is_kept_whole(string method, string nome, string[] args)
        {
            // Appends ",9801" through ",9850", which is 50 items of five characters, and then ")".
            // The clause grows by 251 characters, so even the shortest start of 15 characters
            // reaches 266, past 255. The original ID must still bring its row back.
            args[8] += string.Concat(Enumerable.Range(9801, 50).Select(i => "," + i)) + ")";
            var r = Ger(method, args);
            Assert.Equal(0, r["Return"]);
            // The name is looked for in both outputs because the Titulo variant returns row data
            // in arrNomeCampoId rather than in arrNomeCampo.
            Assert.Contains(nome, Flat(r["arrNomeCampo"]).Concat(Flat(r["arrNomeCampoId"])));
        }

        /// <summary>
        /// Each method words its empty result differently. The last row instead passes an empty
        /// user argument and expects the logon message, under the same Return 10.
        /// </summary>
        [Theory]
        [InlineData("Pesquisa não encontrou nenhuma ocorrência que atenda ao critério informado", "gBusca_Geral_Novo", new[] { Oracle, "1", "7", "ORACLE", "BO", "VCLIENTE", "NOME", "PESSOA_ID", "", "", "acme", "" })]
        [InlineData("Pesquisa não encontrou nenhuma ocorrência que atenda ao conteúdo informado para o campo Funcao.", "gBusca_Geral_Titulo", new[] { Mssql, "1", "7", "SQLSERVER", "BO", "PARTICUL_FUNCAO", "DESCRICAO", "PARTICUL_FUNCAO_ID", "", "", "xx", "Funcao" })]
        [InlineData("Pesquisa não encontrou nenhuma ocorrência", "gBusca_Geral_Id", new[] { Odbc, "1", "7", "MYSQL", "BO", "PESSOA", "NOME", "PESSOA_ID", "99", "" })]
        [InlineData("Pesquisa não encontrou nenhuma ocorrência.", "gBusca_Geral_Mais_Colunas", new[] { Odbc, "1", "7", "MYSQL", "BO", "PESSOA", "NOME", "PESSOA_ID", "", "", "zz", "[\"NOME\"]", "[\"\"]", "1" })]
        [InlineData("Não encontramos nenhum dado para essa pesquisa", "gBusca_Geral_Join", new[] { Odbc, "1", "7", "MYSQL", "BO", "PARTICUL_FUNCAO", "GRUPO_USUARIO_PARTICUL", "DESCRICAO",
            "PARTICUL_FUNCAO.PARTICUL_FUNCAO_ID = GRUPO_USUARIO_PARTICUL.PARTICUL_FUNCAO_ID", "PARTICUL_FUNCAO.PARTICUL_FUNCAO_ID", "GRUPO_USUARIO_PARTICUL_ID", "GRUPO_USUARIO_ID = 5", "", "zz" })]
        [InlineData("Não foi possível identificar seu usuário. Faça o logon novamente", "gBusca_Geral", new[] { Odbc, "1", "", "MYSQL", "BO", "PESSOA", "NOME", "PESSOA_ID", "", "", "acme" })]
        public void Search_without_result_gives_its_message(string message, string method, string[] args)
        {
            var r = Ger(method, args);
            Assert.Equal(10, r["Return"]);
            Assert.Equal(message, r["msgRet"]);
        }

        [Fact]
        public void gBusca_Geral_Id_reads_one_value()
        {
            // The first call returns NOME for PESSOA_ID 3. The second swaps roles: it looks up a
            // row by its UF_NOME value and reads TAB_UF_ID back as text.
            var r = Ger("gBusca_Geral_Id", Odbc, "1", "7", "MYSQL", "BO", "PESSOA", "NOME", "PESSOA_ID", "3", "");
            Assert.Equal("JOAO DA SILVA", r["conteudoCampo"]);
            Assert.Equal("2", Ger("gBusca_Geral_Id", Odbc, "1", "7", "MYSQL", "BO", "TAB_UF", "TAB_UF_ID", "UF_NOME", "Bahia", "")["conteudoCampo"]);
        }

        [Fact]
        public void gBusca_Geral_Join_searches_two_tables()
        {
            // The arguments are the two tables, the search column, the join condition, each
            // table's id column and an extra filter. With empty search text, all four matching
            // rows come back, and the IDs are sorted before comparing so that row order does not
            // matter.
            var r = Ger("gBusca_Geral_Join", Odbc, "1", "7", "MYSQL", "BO", "PARTICUL_FUNCAO", "GRUPO_USUARIO_PARTICUL", "DESCRICAO",
                "PARTICUL_FUNCAO.PARTICUL_FUNCAO_ID = GRUPO_USUARIO_PARTICUL.PARTICUL_FUNCAO_ID", "PARTICUL_FUNCAO.PARTICUL_FUNCAO_ID", "GRUPO_USUARIO_PARTICUL_ID", "GRUPO_USUARIO_ID = 5", "", "");
            Assert.Equal("4", r["qtdeOcorr"]);
            Assert.Equal(new object[] { 1, 2, 3, 4 }, Flat(r["arrNomeCampoId2"]).OrderBy(i => i));
        }

        [Fact]
        public void gBusca_Selger_Ajax_limits_the_grid_to_qtdeReg()
        {
            // The column list is passed as JSON. The "1" is qtdeReg, which caps arrResultado and
            // qtdeRegistro at one record.
            var r = Ger("gBusca_Selger_Ajax", Oracle, "1", "7", "ORACLE", "PESSOA", "[\"NOME\",\"PESSOA_ID\"]", "NOME", "acme", "", "", "1", "", "", "", "");
            Assert.Equal(new object[] { "NOME", "PESSOA_ID" }, r["arrFormato"]);
            Assert.Equal(1, r["qtdeRegistro"]);
            Assert.StartsWith("ACME", (string)Flat(r["arrResultado"])[0]);
        }

        [Fact]
        public void gVerifica_Parametro_reads_one_parameter()
        {
            // The parameter ID goes in as a string, and its value comes back as text.
            var r = Ger("gVerifica_Parametro", Odbc, "1", "7", "MYSQL", "BO", "5657");
            Assert.Equal(0, r["Return"]);
            Assert.Equal("S", r["valorParametro"]);
        }

        [Fact]
        public void gVerifica_Multi_Parametro_reads_in_the_given_order()
        {
            // IDs may be JSON numbers or strings. The result keeps the input order, and an unknown
            // ID leaves null in its slot instead of shortening the array.
            var r = Ger("gVerifica_Multi_Parametro", Odbc, "1", "7", "MYSQL", "BO", "[8001,\"5657\",9999]", "3");
            Assert.Equal(new object[] { "FRETE PESO", "S", null }, r["arrValorParametro"]);
        }

        [Fact]
        public void gVerifica_Multi_Particul_Funcao_stops_at_outer_apply_and_logs_it()
        {
            // A random user ID makes the log row written by this call the only one the lookup
            // below can match.
            var usuario = new Random().Next(100000, 999999).ToString();
            // The argument order differs here: a leading "5" comes before the connection string.
            var r = Ger("gVerifica_Multi_Particul_Funcao", "5", Odbc, "1", usuario, "MYSQL", "BO", "[10,20,30]", "3");
            Assert.Equal(10, r["Return"]);
            // The expected text ends with a space, exactly as the method returns it.
            Assert.Equal("Não foi possível consultar uma ou mais particularidades do usuário ", r["msgRet"]);
            var log = Ger("gBusca_Geral_Id", Odbc, "1", "7", "MYSQL", "BO", "LOG_MSG", "MSG03", "USUARIO_INTERNET_ID", usuario, "");
            // LOG_MSG keeps the failing procedure's name in MSG03. It is read back with
            // gBusca_Geral_Id keyed on the random user.
            Assert.Equal("OBLEVIO.GVERIFICA_MULTI_PARTICUL_FUNCAO", log["conteudoCampo"]);
        }

        [Fact]
        public void gBusca_Geral_Mais_Colunas_formats_the_extra_columns()
        {
            // Two JSON arrays give the extra columns and their formats, which pair up by position.
            // PJ_CGC has no format and contributes nothing to the output.
            var r = Ger("gBusca_Geral_Mais_Colunas", Mssql, "1", "7", "SQLSERVER", "BO", "PESSOA", "NOME", "PESSOA_ID", "", "", "acme",
                "[\"DATA_CADASTRO\",\"LIMITE_CREDITO\",\"PJ_CGC\"]", "[\"dd/MM/yyyy\",\"#,##0.00\"]", "2");
            Assert.Equal(new object[] { 2, 1 }, r["arrNomeCampoId"]);
            // One pipe-joined string holds each row's formatted values in turn, in the same row
            // order as arrNomeCampoId. The values use pt-BR formats, with dot thousands and comma
            // decimals.
            Assert.Equal("19/07/2022|2.500,00|05/03/2021|15.000,50", r["arrConteudoColuna"]);
        }

        [Fact]
        public void gBusca_Geral_Mais_Colunas_Novo_filters_and_orders()
        {
            // The ninth argument is a WHERE clause and the tenth the ORDER BY column. Ordering by
            // PESSOA_ID puts ID 1 first, the reverse of the name order seen above.
            var r = Ger("gBusca_Geral_Mais_Colunas_Novo", Oracle, "1", "7", "ORACLE", "BO", "VCLIENTE", "NOME", "PESSOA_ID", "INDICATIVO_PF_PJ = 'PJ'", "PESSOA_ID", "",
                "[\"LIMITE_CREDITO\"]", "[\"#,##0.00\"]", "1", "");
            Assert.Equal(new object[] { "ACME TRANSPORTES", "ACME LOGISTICA" }, r["arrNomeCampo"]);
            // In this variant arrConteudoColuna is an array with one formatted value per row, not
            // the pipe-joined string of Mais_Colunas.
            Assert.Equal(new object[] { "15.000,50", "2.500,00" }, Flat(r["arrConteudoColuna"]));
        }
    }
}
