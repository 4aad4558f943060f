/*
 * Exposes a COM+ component whose methods build SQL text from caller-supplied table, column, filter
 * and search values, run it through GenericDAO on the connection named by conectadb, and hand the
 * rows back as out arrays and strings. Most searches follow the same order: normalize inputs
 * (upper-casing, trimming, RetiraCaspeta), reject a zero user id or a missing table or column
 * name, in some variants run a Count(*) query to choose between an exact = match and a prefix Like
 * match, then run the main select. Methods return 0 on success and 10 on a handled failure.
 * Failures put a text in msgRet, either an ExceptionSig message or the string returned by
 * DatabaseLog.GravaLog. The class has no fields, so no state carries between calls, and only the
 * two Mais_Colunas entry points share a helper, BuscaMaisColunas.
 */
using OBLEVIO.Data.Repository;
using OBLEVIO.Helpers;
using OBLEVIO.Interfaces;
using System;
using System.Collections.Generic;
using System.EnterpriseServices;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Runtime.InteropServices;


namespace OBLEVIO
{
    /// <summary>
    /// ClassInterfaceType.None means COM clients see no generated class interface and reach these
    /// methods through IECRGER. ComVisible and ProgId register the class for late-bound COM
    /// callers. Pooling and transactions are turned off for this serviced component.
    /// </summary>
    [ProgId("ECRGERNET.GER"), JustInTimeActivation, ObjectPooling(Enabled = false), ClassInterface(ClassInterfaceType.None), Transaction(TransactionOption.NotSupported), EventTrackingEnabled(true), ComVisible(true)]
    public class OBLEVIO : ServicedComponent, IECRGER
    {
        /// <summary>
        /// Returns the first two columns of each matching row as parallel arrays, plus the row
        /// count as a string. Only non-Oracle person tables can add the CGC_CPF and INSCR_EST
        /// columns through campoConcatenado. The Oracle branch lists nomeCampo and nomeCampoId
        /// explicitly, so in that branch those are the first two columns.
        /// </summary>
        public int gBusca_Geral(string conectadb, string empresaId, string inUsuarioId, string bancoDados, string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId, string filtroSql, string campoOrder, string conteudoCampo, out object arrNomeCampo, out object arrNomeCampoId, out string qtdeOcorr, out string msgRet)
        {
            // C# requires every out parameter to be assigned before any return, including the
            // catch paths, so they are cleared up front.
            msgRet = null;
            arrNomeCampo = null;
            arrNomeCampoId = null;
            qtdeOcorr = null;

            // Computed outside the try because the generic catch passes usuarioId to GravaLog for
            // logging.
            int usuarioId = inUsuarioId.ToInt();

            try
            {
                // Table and column names are upper-cased before the person-table check at the Any
                // call, which compares against upper-case literals.
                nomeTabela = nomeTabela?.ToUpper();
                nomeCampo = nomeCampo?.ToUpper();
                if (filtroSql?.Length > 255)
                    filtroSql = filtroSql.Substring(0, 255) + filtroSql.Substring(255, filtroSql.Length - 255);
                filtroSql = filtroSql?.ToUpper();
                // The search text is trimmed, upper-cased and passed through RetiraCaspeta before
                // it is embedded between quotes in the Where clause.
                conteudoCampo = conteudoCampo?.Trim().ToUpper().RetiraCaspeta();
                if (usuarioId == 0)
                    throw new ExceptionSig("Não foi possível identificar seu usuário. Faça o logon novamente");

                if (string.IsNullOrWhiteSpace(nomeTabela) || string.IsNullOrWhiteSpace(nomeCampo) || string.IsNullOrWhiteSpace(nomeCampoId))
                    throw new ExceptionSig("Parâmetros da pesquisa incompletos. Faça o logon novamente");

                // Reads system parameter 5657. A value of "S" adds a state-registration column to
                // person-table selects.
                Dictionary<int, string> param = new HelperDAO(conectadb).Parametros(5657);
                int tipoSelec = 0;
                StringBuilder clausulaSql = new StringBuilder();

                clausulaSql.Clear();

                var campoConcatenado = StringHelpers.ConcatCampoSQL(bancoDados, nomeCampo, nomeCampoId);
                // The person tables (PESSOA and the three V views) get an extra CGC_CPF column.
                // INDICATIVO_PF_PJ picks the CPF for 'PF' rows and the CGC for 'PJ' rows, and any
                // other value yields null.
                if (new[] { "PESSOA", "VCOLABORADOR", "VCLIENTE", "VFORNECEDOR" }.Any(s => s.Equals(nomeTabela.Trim())))
                {
                    if (bancoDados == "ORACLE")
                    {
                        // Oracle uses DECODE for the PF/PJ choice, while the other branch writes
                        // the same choice as a CASE expression with the alias assigned by name.
                        clausulaSql.AppendLine("Select   " + nomeCampo + ", " + nomeCampoId + ", DECODE(INDICATIVO_PF_PJ,'PF',PF_CPF,'PJ',PJ_CGC) AS CGC_CPF");
                        if (param.GetValueOrDefault(5657) == "S") clausulaSql.AppendLine(", DECODE(INDICATIVO_PF_PJ,'PF',PF_RG,'PJ',PJ_INSCR_ESTADUAL) AS INSCR_EST");
                    }
                    else
                    {
                        clausulaSql.AppendLine("Select   " + campoConcatenado + ", CGC_CPF = CASE INDICATIVO_PF_PJ WHEN 'PF' THEN PF_CPF WHEN 'PJ' THEN PJ_CGC END");
                        if (param.GetValueOrDefault(5657) == "S") clausulaSql.AppendLine(", INSCR_EST = CASE INDICATIVO_PF_PJ WHEN 'PF' THEN PF_RG WHEN 'PJ' THEN PJ_INSCR_ESTADUAL END");
                    }
                }
                else
                {
                    clausulaSql.AppendLine("Select   " + campoConcatenado);
                }

                clausulaSql.AppendLine("From   " + nomeTabela);
                if (!string.IsNullOrWhiteSpace(conteudoCampo))
                {
                    // tipoSelec stays 0 in this method, so the search text is matched as a prefix.
                    // For example, "SIL" becomes Like 'SIL%'.
                    if (tipoSelec == 1)
                        clausulaSql.AppendLine("Where     " + nomeCampo + " = '" + conteudoCampo + "'");
                    else
                        clausulaSql.AppendLine("Where     " + nomeCampo + " Like '" + conteudoCampo + "%'");
                }

                // The extra filter is joined with Where when no search text added a Where clause,
                // and with And otherwise.
                if (!string.IsNullOrWhiteSpace(filtroSql))
                    clausulaSql.AppendLine((string.IsNullOrWhiteSpace(conteudoCampo) ? "Where" : "And") + " " + filtroSql);

                // Without campoOrder the rows are ordered by the searched column itself.
                if (!string.IsNullOrWhiteSpace(campoOrder))
                    clausulaSql.AppendLine("Order By " + campoOrder);
                else
                    clausulaSql.AppendLine("Order By " + nomeCampo);

                // The query result is read as rows of column-name/value dictionaries. The as-cast
                // gives null if Query returns some other shape.
                var returnQuery = new GenericDAO(conectadb, null).Query(clausulaSql.ToString()) as IEnumerable<IDictionary<string, object>>;

                // Only a null result lands here. An empty sequence passes through, and the method
                // returns 0 with empty arrays and qtdeOcorr "0".
                if (returnQuery == null)
                    throw new ExceptionSig("Pesquisa não encontrou nenhuma ocorrência.");

                // Each row's values are taken by position, so index 0 and 1 depend on the
                // dictionary keeping the select-list column order.
                arrNomeCampo = returnQuery.Select(l => l.Values.ToArray()[0]).ToArray();
                arrNomeCampoId = returnQuery.Select(l => l.Values.ToArray()[1]).ToArray();
                qtdeOcorr = returnQuery.Count().ToString();

                return 0;
            }
            catch (ExceptionSig ex)
            {
                msgRet = ex.Message;
                return 10;
            }
            catch (Exception ex)
            {
                // GravaLog receives the context message, the exception, the connection and the
                // user, and its return value is what the caller sees in msgRet.
                msgRet = new DatabaseLog().GravaLog("Não foi possível realizar a busca dos dados", ex, conectadb, usuarioId);
                return 10;
            }
        }
        /// <summary>
        /// Same search as gBusca_Geral, but without the parameter-5657 column, with
        /// campoConcatenado on Oracle too, and always with a prefix Like match. Here qtdeOcorr is
        /// an ordinary input parameter rather than out.
        /// </summary>
        public int gBusca_Geral2(string conectadb, string empresaId, string inUsuarioId, string bancoDados, string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId, string filtroSql, string campoOrder, string conteudoCampo, out object arrNomeCampo, out object arrNomeCampoId, string qtdeOcorr, out string msgRet)
        {
            msgRet = null;
            arrNomeCampo = null;
            arrNomeCampoId = null;

            int usuarioId = inUsuarioId.ToInt();

            try
            {
                nomeTabela = nomeTabela?.ToUpper();
                nomeCampo = nomeCampo?.ToUpper();
                if (filtroSql?.Length > 255)
                    filtroSql = filtroSql.Substring(0, 255) + filtroSql.Substring(255, filtroSql.Length - 255);
                filtroSql = filtroSql?.ToUpper();
                conteudoCampo = conteudoCampo?.Trim().ToUpper().RetiraCaspeta();

                if (usuarioId == 0)
                    throw new ExceptionSig("Não foi possível identificar seu usuário. Faça o logon novamente");

                if (string.IsNullOrWhiteSpace(nomeTabela) || string.IsNullOrWhiteSpace(nomeCampo) || string.IsNullOrWhiteSpace(nomeCampoId))
                    throw new ExceptionSig("Parâmetros da pesquisa incompletos. Faça o logon novamente");

                StringBuilder clausulaSql = new StringBuilder();
                var campoConcatenado = StringHelpers.ConcatCampoSQL(bancoDados, nomeCampo, nomeCampoId);
                clausulaSql.Clear();
                // Person tables again get a CGC_CPF column, chosen by INDICATIVO_PF_PJ exactly as
                // in gBusca_Geral.
                if (new[] { "PESSOA", "VCOLABORADOR", "VCLIENTE", "VFORNECEDOR" }.Any(s => s.Equals(nomeTabela.Trim())))
                {
                    if (bancoDados == "ORACLE")
                    {
                        clausulaSql.AppendLine("Select   " + campoConcatenado + ", DECODE(INDICATIVO_PF_PJ,'PF',PF_CPF,'PJ',PJ_CGC) AS CGC_CPF");
                    }
                    else
                    {
                        clausulaSql.AppendLine("Select   " + campoConcatenado + ", CGC_CPF = CASE INDICATIVO_PF_PJ WHEN 'PF' THEN PF_CPF WHEN 'PJ' THEN PJ_CGC END");
                    }
                }
                else
                {
                    clausulaSql.AppendLine("Select   " + campoConcatenado);
                }

                clausulaSql.AppendLine("From   " + nomeTabela);
                if (!string.IsNullOrWhiteSpace(conteudoCampo))
                {
                    // The search text always becomes a prefix match here. For example, "JO" gives
                    // Like 'JO%'.
                    clausulaSql.AppendLine("Where     " + nomeCampo + " Like '" + conteudoCampo + "%'");
                }

                if (!string.IsNullOrWhiteSpace(filtroSql))
                    clausulaSql.AppendLine((string.IsNullOrWhiteSpace(conteudoCampo) ? "Where" : "And") + " " + filtroSql);

                if (!string.IsNullOrWhiteSpace(campoOrder))
                    clausulaSql.AppendLine("Order By " + campoOrder);
                else
                    clausulaSql.AppendLine("Order By " + nomeCampo);

                var returnQuery = new GenericDAO(conectadb, null).Query(clausulaSql.ToString()) as IEnumerable<IDictionary<string, object>>;

                if (returnQuery == null)
                    throw new ExceptionSig("Pesquisa não encontrou nenhuma ocorrência.");

                // Positions 0 and 1 assume the values come back in select-list order.
                arrNomeCampo = returnQuery.Select(l => l.Values.ToArray()[0]).ToArray();
                arrNomeCampoId = returnQuery.Select(l => l.Values.ToArray()[1]).ToArray();

                qtdeOcorr = returnQuery.Count().ToString();

                return 0;
            }
            catch (ExceptionSig ex)
            {
                msgRet = ex.Message;
                return 10;
            }
            catch (Exception ex)
            {
                msgRet = new DatabaseLog().GravaLog("Não foi possível realizar a busca dos dados", ex, conectadb, usuarioId);
                return 10;
            }
        }
        /// <summary>
        /// Looks up a single record by its id column and returns the first selected value,
        /// upper-cased, in conteudoCampo.
        /// </summary>
        public int gBusca_Geral_Id(string conectadb, string empresaId, string inUsuarioId, string bancoDados, string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId, string registroId, string filtroSql, out string conteudoCampo, out string msgRet)
        {
            msgRet = null;
            conteudoCampo = null;
            // The null-conditional means a null user id string becomes 0, which the check below
            // turns into the logon message.
            int usuarioId = inUsuarioId?.ToInt() ?? 0;

            try
            {
                nomeTabela = nomeTabela?.ToUpper();
                nomeCampo = nomeCampo?.ToUpper();
                filtroSql = filtroSql?.ToUpper();
                if (usuarioId == 0)
                    throw new ExceptionSig("Não foi possível identificar o seu usuário. Faça o logon novamente");

                if (string.IsNullOrWhiteSpace(nomeTabela) || string.IsNullOrWhiteSpace(nomeCampo) || string.IsNullOrWhiteSpace(nomeCampoId))
                    throw new ExceptionSig("Parâmetros da pesquisa incompletos. Faça o logon novamente");

                // A record id is required because it is the only value in the Where clause.
                if (string.IsNullOrWhiteSpace(registroId))
                    throw new ExceptionSig("Registro para pesquisa não informado");

                StringBuilder clausulaSql = new StringBuilder();
                clausulaSql.AppendLine("Select    " + nomeCampo);
                clausulaSql.AppendLine("From  " + nomeTabela);
                if (!string.IsNullOrWhiteSpace(nomeCampoId))
                    clausulaSql.AppendLine("Where    " + nomeCampoId + " = ?registroId?");
                if (!string.IsNullOrWhiteSpace(filtroSql))
                    clausulaSql.AppendLine((string.IsNullOrWhiteSpace(nomeCampoId) ? "Where   " : "And    ") + filtroSql);

                // Only the first row is read. If several rows match, the rest are ignored.
                var returnQuery = new GenericDAO(conectadb, null).Query(clausulaSql.ToString(), new { registroId }).FirstOrDefault() as IDictionary<string, object>;
                // Both no row and a row with no columns end in the "not found" message.
                if (returnQuery == null || returnQuery.Count == 0)
                    throw new ExceptionSig("Pesquisa não encontrou nenhuma ocorrência");

                // First() takes the first column of the row. A null value leaves conteudoCampo
                // null instead of throwing.
                conteudoCampo = returnQuery.First().Value?.ToString().ToUpper();
                return 0;
            }
            catch (ExceptionSig ex)
            {
                msgRet = ex.Message;
                return 10;

            }
            catch (Exception ex)
            {
                msgRet = new DatabaseLog().GravaLog("Não foi possível realizar a busca dos dados", ex, conectadb, usuarioId);
                return 10;
            }
        }
        /// <summary>
        /// Searches two tables joined by the caller's join condition and returns three parallel
        /// arrays: the searched column and the two id columns. Unlike the single-table searches, it
        /// does not upper-case the names or the search text.
        /// </summary>
        public int gBusca_Geral_Join(string conectadb, string empresaId, string inUsuarioId, string bancoDados, string nomeProduto, string nomeTabela1, string nomeTabela2, string nomeCampo, string nomeCampoJoin, string nomeCampoId1, string nomeCampoId2, string filtroSql, string campoOrder, string conteudoCampo, out object arrNomeCampo, out object arrNomeCampoId1, out object arrNomeCampoId2, out string qtdeOcorr, out string msgRet)
        {
            arrNomeCampo = null;
            arrNomeCampoId1 = null;
            arrNomeCampoId2 = null;
            qtdeOcorr = null;
            msgRet = null;
            int usuarioId = inUsuarioId?.ToInt() ?? 0;
            try
            {
                // The user check comes first, before any input is normalized or any query is
                // built.
                if (usuarioId == 0)
                    throw new ExceptionSig("Não identificamos seu código de usuário! Por favor faça um novo logon no sistema");

                conteudoCampo = conteudoCampo?.RetiraCaspeta();

                StringBuilder Sql = new StringBuilder();
                // With search text, a Count(*) pre-check using the same tables, join and prefix
                // condition runs first. A zero count stops here with its own message, before the
                // row query runs.
                if (!string.IsNullOrWhiteSpace(conteudoCampo))
                {
                    Sql.AppendLine("Select   Count(*) Contador");
                    Sql.AppendLine("From     " + nomeTabela1 + ", " + nomeTabela2);
                    // nomeCampoJoin is used as a whole condition, for example "A.ID = B.A_ID", and
                    // the two tables are listed comma-separated.
                    Sql.AppendLine("Where    " + nomeCampoJoin);
                    Sql.AppendLine("And      " + nomeCampo + " Like '" + conteudoCampo + "%'");
                    if (!string.IsNullOrWhiteSpace(filtroSql))
                        Sql.AppendLine("And      " + filtroSql);

                    var contador = new GenericDAO(conectadb, null).ExecuteScalar<int>(Sql.ToString());
                    if (contador == 0)
                        throw new ExceptionSig("Não encontramos nenhum dado para essa pesquisa");
                }

                var campoConcatenado = StringHelpers.ConcatCampoSQL(bancoDados, nomeCampo, nomeCampoId1, nomeCampoId2);
                // The builder is reused, so it is cleared before the row query is written.
                Sql.Clear();
                Sql.AppendLine("Select   " + campoConcatenado);
                Sql.AppendLine("From     " + nomeTabela1 + ", " + nomeTabela2);
                Sql.AppendLine("Where    " + nomeCampoJoin);
                if (!string.IsNullOrWhiteSpace(conteudoCampo))
                {
                    Sql.AppendLine("And      " + nomeCampo + " Like '" + conteudoCampo + "%'");
                }
                if (!string.IsNullOrWhiteSpace(filtroSql))
                {
                    // This query has no Order By, so the row order is whatever the database
                    // returns.
                    Sql.AppendLine("And    " + filtroSql);
                }

                var returnQuery = new GenericDAO(conectadb, null).Query<dynamic>(Sql.ToString());
                // The count comes back as a string, and the check below reads it with ToInt. A
                // null result or "0" both end in the not-found message.
                qtdeOcorr = returnQuery?.Count().ToString();

                if (qtdeOcorr == null || qtdeOcorr.ToInt() == 0)
                    throw new ExceptionSig("Pesquisa não encontrou nenhuma ocorrência.");

                var arrCol = new List<object[]>();
                // Each dynamic row is cast to a dictionary so its values can be copied into an
                // array by position.
                foreach (dynamic linha in returnQuery)
                {
                    arrCol.Add(
                        (linha as IDictionary<string, object>).Values.ToArray()
                        );
                }

                // Positions 0, 1 and 2 match the three names given to ConcatCampoSQL, as long as
                // the values keep select-list order.
                arrNomeCampo = arrCol.Select(l => l[0]).ToArray();
                arrNomeCampoId1 = arrCol.Select(l => l[1]).ToArray();
                arrNomeCampoId2 = arrCol.Select(l => l[2]).ToArray();
                return 0;
            }
            catch (ExceptionSig ex)
            {
                msgRet = ex.Message;
                return 10;
            }
            catch (Exception ex)
            {
                msgRet = new DatabaseLog().GravaLog("Não foi executar a consulta", ex, conectadb, usuarioId);
                return 10;
            }
        }
        /// <summary>
        /// Variant of gBusca_Geral that counts exact matches first. It uses = when exactly one row
        /// equals the search text, or when tipoSelec is "=", and a prefix Like otherwise.
        /// </summary>
        public int gBusca_Geral_Novo(string conectadb, string empresaId, string inUsuarioId, string bancoDados, string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId, string filtroSql, string campoOrder, string conteudoCampo, out object arrNomeCampo, out object arrNomeCampoId, string qtdeOcorr, out string msgRet, string tipoSelec = null)
        {
            msgRet = null;
            arrNomeCampo = null;
            arrNomeCampoId = null;

            int usuarioId = inUsuarioId?.ToInt() ?? 0;

            try
            {
                nomeTabela = nomeTabela?.ToUpper();
                nomeCampo = nomeCampo?.ToUpper();
                filtroSql = filtroSql?.ToUpper();

                // The filter is upper-cased before this length check, whereas gBusca_Geral
                // upper-cases it after.
                if (filtroSql?.Length > 255)
                    filtroSql = filtroSql.Substring(0, 255) + filtroSql.Substring(255, filtroSql.Length - 255);

                conteudoCampo = conteudoCampo?.Trim().ToUpper().RetiraCaspeta();

                if (usuarioId == 0)
                    throw new ExceptionSig("Não foi possível identificar seu usuário. Faça o logon novamente");

                if (string.IsNullOrWhiteSpace(nomeTabela) || string.IsNullOrWhiteSpace(nomeCampo) || string.IsNullOrWhiteSpace(nomeCampoId))
                    throw new ExceptionSig("Parâmetros da pesquisa incompletos. Faça o logon novamente");

                var contador = 0;

                StringBuilder clausulaSql = new StringBuilder();
                // The count uses equality, not a prefix. If nothing equals the search text
                // exactly, the method stops even when prefix matches would exist.
                if (!string.IsNullOrWhiteSpace(conteudoCampo))
                {
                    clausulaSql.AppendLine("Select    Count(*) Contador");
                    clausulaSql.AppendLine("From     " + nomeTabela);

                    if (!string.IsNullOrWhiteSpace(nomeCampo))
                        clausulaSql.AppendLine("Where    " + nomeCampo + " = '" + conteudoCampo + "'");

                    // Inside this block the search text is non-blank, so the filter is always
                    // joined with And.
                    if (!string.IsNullOrWhiteSpace(filtroSql))
                        clausulaSql.AppendLine((string.IsNullOrWhiteSpace(conteudoCampo) ? "Where" : "And") + " " + filtroSql);

                    contador = new GenericDAO(conectadb, null).ExecuteScalar<int>(clausulaSql.ToString());

                    if (contador == 0)
                        throw new ExceptionSig("Pesquisa não encontrou nenhuma ocorrência que atenda ao critério informado");
                }

                clausulaSql.Clear();
                var campoConcatenado = StringHelpers.ConcatCampoSQL(bancoDados, nomeCampo, nomeCampoId);
                if (new[] { "PESSOA", "VCOLABORADOR", "VCLIENTE", "VFORNECEDOR" }.Any(s => s.Equals(nomeTabela.Trim())))
                {
                    if (bancoDados == "ORACLE")
                        clausulaSql.AppendLine("Select   " + nomeCampo + ", " + nomeCampoId + ", DECODE(INDICATIVO_PF_PJ,'PF',PF_CPF,'PJ',PJ_CGC) AS CGC_CPF");
                    else
                        clausulaSql.AppendLine("Select   " + campoConcatenado + ", CGC_CPF = CASE INDICATIVO_PF_PJ WHEN 'PF' THEN PF_CPF WHEN 'PJ' THEN PJ_CGC END");
                }
                else
                {
                    clausulaSql.AppendLine("Select   " + campoConcatenado);
                }

                clausulaSql.AppendLine("From     " + nomeTabela);
                if (!string.IsNullOrWhiteSpace(conteudoCampo))
                {
                    // Example: searching "ANA" with one exact match gives = 'ANA'. With three
                    // exact matches it gives Like 'ANA%', which also returns rows such as
                    // "ANABEL".
                    if (contador == 1 || tipoSelec == "=")
                        clausulaSql.AppendLine("Where     " + nomeCampo + " = '" + conteudoCampo + "'");
                    else
                        clausulaSql.AppendLine("Where     " + nomeCampo + " Like '" + conteudoCampo + "%'");
                }

                if (!string.IsNullOrWhiteSpace(filtroSql))
                    clausulaSql.AppendLine((string.IsNullOrWhiteSpace(conteudoCampo) ? "Where " : "And    ") + " " + filtroSql);

                if (!string.IsNullOrWhiteSpace(campoOrder))
                    clausulaSql.AppendLine("Order By  " + campoOrder);
                else
                    clausulaSql.AppendLine("Order By  " + nomeCampo);

                var returnQuery = new GenericDAO(conectadb, null).Query(clausulaSql.ToString()) as IEnumerable<IDictionary<string, object>>;
                if (returnQuery == null)
                    throw new ExceptionSig("Pesquisa não encontrou nenhuma ocorrência.");

                // The first two values of each row fill the name and id arrays. Here qtdeOcorr is
                // an input parameter, as in gBusca_Geral2.
                arrNomeCampo = returnQuery.Select(l => l.Values.ToArray()[0]).ToArray();
                arrNomeCampoId = returnQuery.Select(l => l.Values.ToArray()[1]).ToArray();
                qtdeOcorr = returnQuery.Count().ToString();
                return 0;
            }
            catch (ExceptionSig ex)
            {
                msgRet = ex.Message;
                return 10;
            }
            catch (Exception ex)
            {
                msgRet = new DatabaseLog().GravaLog("Não foi possível realizar a busca dos dados", ex, conectadb, usuarioId);
                return 10;
            }
        }

        /// <summary>
        /// Like gBusca_Geral_Novo, but it rejects special characters in the search text and uses
        /// tituloCampo to name the field in messages. It returns the column names in arrNomeCampo
        /// and every row's values in arrNomeCampoId.
        /// </summary>
        public int gBusca_Geral_Titulo(string conectadb, string empresaId, string inUsuarioId, string bancoDados, string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId, string filtroSql, string campoOrder, string conteudoCampo, string tituloCampo, out object arrNomeCampo, out object arrNomeCampoId, out string qtdeOcorr, out string msgRet)
        {
            msgRet = null;
            arrNomeCampoId = null;
            arrNomeCampo = null;
            qtdeOcorr = null;

            int usuarioId = inUsuarioId.ToInt();

            try
            {
                nomeTabela = nomeTabela?.ToUpper();
                nomeCampo = nomeCampo?.ToUpper();
                conteudoCampo = conteudoCampo?.ToUpper();

                if (filtroSql?.Length > 255)
                    filtroSql = filtroSql.Substring(0, 255) + filtroSql.Substring(255, filtroSql.Length - 255);

                filtroSql = filtroSql?.ToUpper();

                // Trim and RetiraCaspeta run only on non-blank text, so a null search text stays
                // null.
                if (!string.IsNullOrWhiteSpace(conteudoCampo))
                    conteudoCampo = conteudoCampo.Trim().RetiraCaspeta();

                if (usuarioId == 0)
                    throw new ExceptionSig("Não foi possível identificar seu usuário. Faça o logon novamente");

                if (string.IsNullOrWhiteSpace(nomeTabela) || string.IsNullOrWhiteSpace(nomeCampo) || string.IsNullOrWhiteSpace(nomeCampoId))
                    throw new ExceptionSig("Parâmetros da pesquisa incompletos. Faça o logon novamente");

                // Any of the characters ' < > ( ) ; % & + or " in the search text is reported by
                // its first occurrence. For example, "A%B" gives a message naming "%".
                var expressaoCaractEspeciais = Regex.Match(conteudoCampo ?? "", "['<>();%&+\"]");
                if (expressaoCaractEspeciais.Success)
                {
                    msgRet = "Parâmetros inválidos para a consulta. Retire o símbolo " + expressaoCaractEspeciais.Value;
                    if (!string.IsNullOrWhiteSpace(tituloCampo))
                        msgRet += " do campo " + tituloCampo;

                    // This failure returns 10 directly without going through ExceptionSig, so
                    // msgRet was already built above.
                    return 10;
                }

                int tipoSelec = 0;
                StringBuilder clausulaSql = new StringBuilder();
                if (!string.IsNullOrWhiteSpace(conteudoCampo))
                {
                    // Monta Clausula para pesquisar a quantidade de registros com o starting com e operador =
                    clausulaSql.AppendLine("Select    Count(*)");
                    clausulaSql.AppendLine("From     " + nomeTabela);

                    if (!string.IsNullOrWhiteSpace(nomeCampo))
                        clausulaSql.AppendLine("Where " + nomeCampo + " = '" + conteudoCampo + "'");

                    // A Where clause is always present here because nomeCampo was checked as
                    // non-blank above.
                    if (!string.IsNullOrWhiteSpace(filtroSql))
                        clausulaSql.AppendLine("And " + filtroSql);

                    // The exact-match count is stored in tipoSelec. A value of 1 switches the main
                    // query to =, and any other value above zero uses a prefix Like.
                    tipoSelec = new GenericDAO(conectadb, null).ExecuteScalar<int>(clausulaSql.ToString());
                    if (tipoSelec == 0)
                    {
                        if (!string.IsNullOrWhiteSpace(tituloCampo))
                            throw new ExceptionSig("Pesquisa não encontrou nenhuma ocorrência que atenda ao conteúdo informado para o campo " + tituloCampo + ".");
                        else
                            throw new ExceptionSig("Pesquisa não encontrou nenhum resultado para os filtros informados.");
                    }
                }

                clausulaSql.Clear();
                var campoConcatenado = StringHelpers.ConcatCampoSQL(bancoDados, nomeCampo, nomeCampoId);
                if (new[] { "PESSOA", "VCOLABORADOR", "VCLIENTE", "VFORNECEDOR" }.Any(s => s.Equals(nomeTabela.Trim())))
                {
                    if (bancoDados == "ORACLE")
                        clausulaSql.AppendLine("Select   " + nomeCampo + ", " + nomeCampoId + ", DECODE(INDICATIVO_PF_PJ,'PF',PF_CPF,'PJ',PJ_CGC) AS CGC_CPF");
                    else
                        clausulaSql.AppendLine("Select   " + campoConcatenado + ", CGC_CPF = CASE INDICATIVO_PF_PJ WHEN 'PF' THEN PF_CPF WHEN 'PJ' THEN PJ_CGC END");
                }
                else
                    clausulaSql.AppendLine("Select   " + campoConcatenado);

                clausulaSql.AppendLine("From     " + nomeTabela);
                if (!string.IsNullOrWhiteSpace(conteudoCampo))
                {
                    if (tipoSelec == 1)
                        clausulaSql.AppendLine("Where     " + nomeCampo + " = '" + conteudoCampo + "'");
                    else
                        clausulaSql.AppendLine("Where     " + nomeCampo + " Like '" + conteudoCampo + "%'");
                }

                if (!string.IsNullOrWhiteSpace(filtroSql))
                    clausulaSql.AppendLine((string.IsNullOrWhiteSpace(conteudoCampo) ? "Where" : "And") + " " + filtroSql);

                if (!string.IsNullOrWhiteSpace(campoOrder))
                    clausulaSql.AppendLine("Order By " + campoOrder);
                else
                    clausulaSql.AppendLine("Order By " + nomeCampo);

                // This call uses the one-argument GenericDAO constructor, unlike the earlier
                // searches that pass null as the second argument.
                var returnQuery = new GenericDAO(conectadb).Query(clausulaSql.ToString()) as IEnumerable<IDictionary<string, object>>;

                if (returnQuery == null)
                    throw new ExceptionSig("Pesquisa não encontrou nenhuma ocorrência.");

                // Column names come from the keys of the first row. With no rows, FirstOrDefault
                // yields null, so arrNomeCampo is null while the method still returns 0.
                arrNomeCampo = returnQuery.FirstOrDefault()?.Select(l => l.Key).ToArray<object>();
                // Every row's values are gathered as an array per row, and ImperativeConvert turns
                // the jagged array into the value the COM caller receives.
                arrNomeCampoId = returnQuery.Select(l => l.Select(c => c.Value).ToArray()).ToArray().ImperativeConvert();
                qtdeOcorr = returnQuery.Count().ToString();
                return 0;
            }
            catch (ExceptionSig ex)
            {
                msgRet = ex.Message;
                return 10;
            }
            catch (Exception ex)
            {
                msgRet = new DatabaseLog().GravaLog("Não foi possível realizar a busca dos dados", ex, conectadb, usuarioId);
                return 10;
            }
        }

        /// <summary>
        /// Generic lookup that returns column names in arrFormato and row values in arrResultado.
        /// By default it caps the rows at 50, or at qtdeReg when that is positive. Tipo "W"
        /// replaces the value match with the caller's whereAdic alone.
        /// </summary>
        public int gBusca_Selger_Ajax(string conectadb, string empresaId, string inUsuarioId, string bancoDados, out string msgRet, string tabela, object inarrCampos, string campoValor, string valor, string whereAdic, string operador, string qtdeReg, string tipo, string naoUsaTop, string indicQueryOption, string clausulaCollate, out object arrFormato, out object arrResultado, out int qtdeColuna, out int qtdeRegistro)
        {
            arrResultado = null;
            arrFormato = null;
            qtdeColuna = 0;
            qtdeRegistro = 0;
            msgRet = null;

            int usuarioId = inUsuarioId.ToInt();

            try
            {
                // The column list arrives as a COM array and is read as strings. Duplicates that
                // differ only in case are dropped, keeping the first spelling.
                IEnumerable<string> arrCampos = ((Array)inarrCampos).Cast<string>();

                // Single quotes are removed from the value before it is placed between quotes in
                // the SQL.
                valor = valor?.Replace("'", "").ToUpper();

                arrCampos = arrCampos.Distinct(StringComparer.InvariantCultureIgnoreCase).ToArray();

                StringBuilder sqlBuilder = new StringBuilder();
                if (bancoDados.Equals("ORACLE", StringComparison.InvariantCultureIgnoreCase))
                {
                    // On Oracle the row cap is a ROWNUM condition inside a subquery. The closing
                    // parenthesis comes with the ROWNUM line, and Order By 1 sorts only the rows
                    // already capped.
                    sqlBuilder.AppendLine("Select * From (");
                    sqlBuilder.AppendLine("    Select " + string.Join(",", arrCampos));
                    sqlBuilder.AppendLine("    From " + tabela);
                    if (tipo == "W")
                    {
                        sqlBuilder.AppendLine("Where    " + whereAdic);
                    }
                    else
                    {
                        if (operador?.Trim() == "=")
                            sqlBuilder.AppendLine("Where    " + campoValor + " = '" + valor + "'");
                        else
                            sqlBuilder.AppendLine("Where    " + campoValor + " Like '" + valor + "%'");

                        if (!string.IsNullOrWhiteSpace(whereAdic))
                            sqlBuilder.AppendLine("And  " + whereAdic);
                    }

                    // Example: qtdeReg "20" gives ROWNUM <= 20. A value of "0" or one that ToInt
                    // reads as non-positive falls back to 50.
                    if (qtdeReg?.ToInt() > 0)
                        sqlBuilder.AppendLine("And ROWNUM <= " + qtdeReg + ")");
                    else
                        sqlBuilder.AppendLine("And ROWNUM <= 50)");

                    sqlBuilder.AppendLine("Order By 1");

                }
                else
                {
                    // For other databases the cap is a Top clause. If naoUsaTop is "S", the row
                    // count is not limited.
                    if (naoUsaTop?.ToUpper() == "S")
                        sqlBuilder.Append("Select");
                    else if (qtdeReg?.ToInt() > 0)
                        sqlBuilder.Append("Select Top " + qtdeReg);
                    else
                        sqlBuilder.Append("Select Top 50");

                    sqlBuilder.AppendLine(" " + string.Join(",", arrCampos));
                    sqlBuilder.AppendLine("From " + tabela);

                    if (tipo == "W")
                    {
                        sqlBuilder.AppendLine("Where  " + whereAdic);
                    }
                    else
                    {
                        if (operador?.Trim() == "=")
                            sqlBuilder.AppendLine("Where " + campoValor + " = '" + valor + "'");
                        else
                        {
                            sqlBuilder.AppendLine("Where " + campoValor + " Like '" + valor + "%'");
                            // The collate clause is appended only after the Like condition, not
                            // after the = condition or the "W" branch.
                            if (!string.IsNullOrWhiteSpace(clausulaCollate))
                                sqlBuilder.AppendLine(clausulaCollate);
                        }

                        if (!string.IsNullOrWhiteSpace(whereAdic))
                            sqlBuilder.AppendLine("And  " + whereAdic);
                    }

                    sqlBuilder.AppendLine("Order By " + campoValor);
                }

                string queryOptions = null;
                // If indicQueryOption is "S", GenericDAO receives an option string that turns on
                // ANSI_NULLS and ANSI_WARNINGS for the query.
                if (indicQueryOption == "S")
                    queryOptions = "SET ANSI_NULLS, ANSI_WARNINGS ON";

                var returnQuery = new GenericDAO(conectadb, queryOptions).Query(sqlBuilder.ToString()) as IEnumerable<IDictionary<string, object>>;

                // No rows still returns 0. The caller tells this case apart by msgRet or by
                // qtdeRegistro staying 0.
                if (returnQuery == null || returnQuery.Count() == 0)
                {
                    msgRet = "Pesquisa não encontrou nenhuma ocorrência";
                    return 0;
                }

                // Column names come from the first row's keys, and qtdeColuna is their count.
                arrFormato = returnQuery.FirstOrDefault()?.Select(l => l.Key).ToArray<object>();
                qtdeColuna = ((Array)arrFormato).Length;
                arrResultado = returnQuery.Select(l => l.Select(c => c.Value).ToArray()).ToArray().ImperativeConvert();
                qtdeRegistro = returnQuery.Count();

                return 0;
            }
            catch (ExceptionSig ex)
            {
                msgRet = ex.Message;
                return 10;
            }
            catch (Exception ex)
            {
                msgRet = new DatabaseLog().GravaLog("Não foi possível fazer a consulta", ex, conectadb, usuarioId);
                return 10;
            }
        }
        /// <summary>
        /// Reads several system parameters in one query and returns their values in the same order
        /// as the ids given.
        /// </summary>
        public int gVerifica_Multi_Parametro(string conectadb, string empresaId, string inUsuarioId, string bancoDados, string nomeProduto, object inarrParametroId, out object arrValorParametro, out string msgRet, ref string TamArr)
        {
            msgRet = null;
            arrValorParametro = null;
            int usuarioId = inUsuarioId.ToInt();

            try
            {
                // Because only a catch for Exception exists here, the ExceptionSig below is also
                // sent to GravaLog instead of being returned as its bare message.
                var arrParmId = ((Array)inarrParametroId).Cast<object>();

                if (arrParmId == null || arrParmId.Count() == 0)
                    throw new ExceptionSig("Parâmetros não informados. Faça um novo logon");

                StringBuilder query = new StringBuilder();
                query.AppendLine("Select Tab_Parametro_Sistema_Id, Parametro");
                query.AppendLine("From   Tab_Parametro_Sistema");
                // Only ids that ToInt reads as positive enter the In list.
                query.AppendLine("Where  Tab_Parametro_Sistema_Id In (" + string.Join(",", arrParmId.Where(p => p.ToInt() > 0)) + ")");
                query.AppendLine("Order By Tab_Parametro_Sistema_Id");

                // Results are keyed by parameter id so they can be matched back to the requested
                // order.
                var dbReturn = new GenericDAO(conectadb).Query<dynamic>(query.ToString()).ToDictionary(row => (int)row.Tab_Parametro_Sistema_Id, row => (string)row.Parametro);

                // Example: ids [3, 0, 7] where only 3 exists give [value of 3, null, null].
                // Missing or non-positive ids yield null in their slot.
                arrValorParametro = arrParmId.Select(p => dbReturn.TryGetValue(p.ToInt(), out var parametro) ? parametro : null).ToArray();
                return 0;
            }
            catch (Exception ex)
            {
                msgRet = new DatabaseLog().GravaLog("Não foi possível consultar os parâmetros", ex, conectadb, usuarioId);
                return 10;
            }
        }

        /// <summary>
        /// For each requested function id, returns that user group's Presenca_Particularidade in
        /// input order, or null when none applies.
        /// </summary>
        public int gVerifica_Multi_Particul_Funcao(string grupoUsuarioId, string conectadb, string empresaId, string inUsuarioId, string bancoDados, string nomeProduto, object inarrParticulFuncaoId, out object arrPresencaParticularidade, out string msgRet, ref string tamArr)
        {
            msgRet = null;
            arrPresencaParticularidade = null;
            int usuarioId = inUsuarioId?.ToInt() ?? 0;

            var arrCodPP = ((Array)inarrParticulFuncaoId).Cast<object>();
            try
            {
                StringBuilder query = new StringBuilder();
                query.AppendLine("Select PF.Particul_Funcao_Id, GRP.Presenca_Particularidade");
                query.AppendLine("From   Particul_Funcao PF");
                // Outer Apply keeps every listed function even when no group row matches. Top 1
                // with the descending id order picks the newest active row (Tab_Status_Id = 1) for
                // the group.
                query.AppendLine("     Outer Apply (");
                query.AppendLine("\t\t    Select\tTop 1 *");
                query.AppendLine("\t\t\tFrom\tGrupo_Usuario_Particul GRP");
                query.AppendLine("\t\t\tWhere\tGRP.Particul_Funcao_Id = PF.Particul_Funcao_Id");
                query.AppendLine("\t\t\tAnd\t\tGRP.Tab_Status_Id = 1");
                // A null group id becomes 0 in the condition.
                query.AppendLine("\t\t\tAnd\t\tGRP.Grupo_Usuario_Id = " + (grupoUsuarioId?.ToInt() ?? 0));
                query.AppendLine("\t\t\tOrder By GRP.Grupo_Usuario_Particul_Id Desc");
                query.AppendLine("     ) GRP");
                query.AppendLine("Where  PF.Particul_Funcao_Id In (" + string.Join(",", arrCodPP.Where(s => s.ToInt() > 0)) + ")");
                query.AppendLine("Order By PF.Particul_Funcao_Id");

                var dbReturn = new GenericDAO(conectadb).Query<dynamic>(query.ToString()).ToDictionary(row => (int)row.Particul_Funcao_Id, row => (string)row.Presenca_Particularidade);

                // Example: ids [12, 15] with only 12 found give [its value, null]. Ids that ToInt
                // reads as 0 or below are left out of the In list and also map to null.
                arrPresencaParticularidade = arrCodPP.Select(p => dbReturn.TryGetValue(p.ToInt(), out var presencaPP) ? presencaPP : null).ToArray();
                return 0;
            }
            catch (ExceptionSig ex)
            {
                msgRet = ex.Message;
                return 10;
            }
            catch (Exception ex)
            {
                msgRet = new DatabaseLog().GravaLog("Não foi possível consultar uma ou mais particularidades do usuário ", ex, conectadb, usuarioId);
                return 10;
            }
        }
        /// <summary>
        /// Reads a single system parameter value by id and returns it through valorParametro.
        /// </summary>
        public int gVerifica_Parametro(string conectadb, string empresaId, string inUsuarioId, string bancoDados, string nomeProduto, string parametroId, out string valorParametro, out string msgRet)
        {
            msgRet = null;
            valorParametro = null;
            int usuarioId = inUsuarioId.ToInt();

            try
            {
                if (string.IsNullOrWhiteSpace(parametroId))
                    throw new ExceptionSig("Parâmetros de pesquisa incompletos. Faça um novo logon.");

                parametroId = parametroId.RetiraCaspeta();

                StringBuilder query = new StringBuilder();
                query.AppendLine("Select Parametro");
                query.AppendLine("From   Tab_Parametro_Sistema");
                query.AppendLine("Where  Tab_Parametro_Sistema_Id = ?Parametro?");

                // The id is converted with ToInt and passed as a query parameter, so "12" and "
                // 12" mean the same row if ToInt accepts both.
                valorParametro = new GenericDAO(conectadb).ExecuteScalar<string>(query.ToString(), new { Parametro = parametroId.ToInt() });
            }
            catch (ExceptionSig ex)
            {
                msgRet = ex.Message;
                return 10;

            }
            catch (System.Exception ex)
            {
                msgRet = new DatabaseLog().GravaLog("Não foi possível consultar o parâmetro " + parametroId, ex, conectadb, usuarioId);
                return 10;
            }
            // Success is returned only after the try completes. Each catch returns 10 on its own.
            return 0;
        }
        /// <summary>
        /// Wrapper without the count pre-check. It flattens the extra-column grid into one
        /// "|"-separated string.
        /// </summary>
        public int gBusca_Geral_Mais_Colunas(string conectadb, string empresaId, string inUsuarioId, string bancoDados, string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId, string filtroSql, string campoOrder, string conteudoCampo, out object arrNomeCampo, out object arrNomeCampoId, out string qtdeOcorr, out string msgRet, object arrNomecoluna, object arrFormatocoluna, string qtdeColunas, out string arrConteudoColuna)
        {
            var ret = BuscaMaisColunas(conectadb, inUsuarioId, bancoDados, nomeTabela, nomeCampo, nomeCampoId, filtroSql, campoOrder, conteudoCampo, out arrNomeCampo, out arrNomeCampoId, out qtdeOcorr, out msgRet, arrNomecoluna, arrFormatocoluna, qtdeColunas, out var conteudo, null, false);
            // Cast on a two-dimensional array enumerates it row by row. For example, rows [a, b]
            // and [c, d] become "a|b|c|d".
            arrConteudoColuna = conteudo == null ? null : string.Join("|", conteudo.Cast<object>());
            return ret;
        }

        /// <summary>
        /// Wrapper with the count pre-check enabled. It returns the extra-column grid unchanged as
        /// a two-dimensional array.
        /// </summary>
        public int gBusca_Geral_Mais_Colunas_Novo(string conectadb, string empresaId, string inUsuarioId, string bancoDados, string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId, string filtroSql, string campoOrder, string conteudoCampo, out object arrNomeCampo, out object arrNomeCampoId, out string qtdeOcorr, out string msgRet, object arrNomecoluna, object arrFormatocoluna, string qtdeColunas, out object arrConteudoColuna, string tipoSelec)
        {
            var ret = BuscaMaisColunas(conectadb, inUsuarioId, bancoDados, nomeTabela, nomeCampo, nomeCampoId, filtroSql, campoOrder, conteudoCampo, out arrNomeCampo, out arrNomeCampoId, out qtdeOcorr, out msgRet, arrNomecoluna, arrFormatocoluna, qtdeColunas, out var conteudo, tipoSelec, true);
            arrConteudoColuna = conteudo;
            return ret;
        }

        /// <summary>
        /// Shared search behind both Mais_Colunas entry points. It adds up to qtdeColunas extra
        /// columns, formats them, and passes the search text as a query parameter instead of
        /// embedding it. An empty result throws here rather than returning 0.
        /// </summary>
        private int BuscaMaisColunas(string conectadb, string inUsuarioId, string bancoDados, string nomeTabela, string nomeCampo, string nomeCampoId, string filtroSql, string campoOrder, string conteudoCampo, out object arrNomeCampo, out object arrNomeCampoId, out string qtdeOcorr, out string msgRet, object arrNomecoluna, object arrFormatocoluna, string qtdeColunas, out object[,] arrConteudoColuna, string tipoSelec, bool novo)
        {
            msgRet = null;
            arrNomeCampo = null;
            arrNomeCampoId = null;
            arrConteudoColuna = null;
            qtdeOcorr = null;

            int usuarioId = inUsuarioId?.ToInt() ?? 0;

            try
            {
                nomeTabela = nomeTabela?.ToUpper();
                nomeCampo = nomeCampo?.ToUpper();
                filtroSql = filtroSql?.ToUpper();
                conteudoCampo = conteudoCampo?.Trim().ToUpper().RetiraCaspeta();

                if (usuarioId == 0)
                    throw new ExceptionSig("Não foi possível identificar seu usuário. Faça o logon novamente");

                if (string.IsNullOrWhiteSpace(nomeTabela) || string.IsNullOrWhiteSpace(nomeCampo) || string.IsNullOrWhiteSpace(nomeCampoId))
                    throw new ExceptionSig("Parâmetros da pesquisa incompletos. Faça o logon novamente");

                // Only the first qtdeColunas names are used. A value of zero or below adds no
                // extra columns.
                var colunas = ((Array)arrNomecoluna).Cast<object>().Take(qtdeColunas.ToInt()).Select(c => c?.ToString()).ToArray();
                var formatos = ((Array)arrFormatocoluna).Cast<object>().Select(f => f?.ToString()).ToArray();
                // An explicit tipoSelec of "=" forces equality. When novo is true, exactly one
                // exact match also forces it.
                var igual = tipoSelec == "=";

                StringBuilder clausulaSql = new StringBuilder();
                if (novo && !string.IsNullOrWhiteSpace(conteudoCampo))
                {
                    clausulaSql.AppendLine("Select    Count(*) Contador");
                    clausulaSql.AppendLine("From     " + nomeTabela);
                    clausulaSql.AppendLine("Where    " + nomeCampo + " = ?conteudoCampo?");
                    if (!string.IsNullOrWhiteSpace(filtroSql))
                        clausulaSql.AppendLine("And " + filtroSql);

                    // The count binds conteudoCampo by name through the anonymous object, matching
                    // the conteudoCampo placeholder in the text.
                    var contador = new GenericDAO(conectadb).ExecuteScalar<int>(clausulaSql.ToString(), new { conteudoCampo });
                    if (contador == 0)
                        throw new ExceptionSig("Pesquisa não encontrou nenhuma ocorrência que atenda ao critério informado");
                    // The or-assignment keeps an explicit "=" request even when the count is above
                    // 1.
                    igual |= contador == 1;
                    clausulaSql.Clear();
                }

                // The selected columns are the search column, the id column, then the extra
                // columns, in that order. The extra values below are indexed by that order.
                clausulaSql.AppendLine("Select   " + StringHelpers.ConcatCampoSQL(bancoDados, new[] { nomeCampo, nomeCampoId }.Concat(colunas).ToArray()));
                clausulaSql.AppendLine("From     " + nomeTabela);
                if (!string.IsNullOrWhiteSpace(conteudoCampo))
                    clausulaSql.AppendLine("Where     " + nomeCampo + (igual ? " = " : " Like ") + "?conteudoCampo?");

                if (!string.IsNullOrWhiteSpace(filtroSql))
                    clausulaSql.AppendLine((string.IsNullOrWhiteSpace(conteudoCampo) ? "Where" : "And") + " " + filtroSql);

                clausulaSql.AppendLine("Order By " + (string.IsNullOrWhiteSpace(campoOrder) ? nomeCampo : campoOrder));

                // For Like the bound value gets a trailing %. For example, "SIL" is sent as
                // "SIL%", while equality sends "SIL".
                var returnQuery = new GenericDAO(conectadb).Query(clausulaSql.ToString(), new { conteudoCampo = igual ? conteudoCampo : conteudoCampo + "%" }).Cast<IDictionary<string, object>>().ToList();
                if (returnQuery.Count == 0)
                    throw new ExceptionSig("Pesquisa não encontrou nenhuma ocorrência.");

                arrNomeCampo = returnQuery.Select(l => l.Values.ToArray()[0]).ToArray();
                arrNomeCampoId = returnQuery.Select(l => l.Values.ToArray()[1]).ToArray();
                // Extra values start at position 2. A value is formatted only if it is
                // IFormattable and has a non-empty format at the same index. For example, 12.5
                // with format "N2" becomes "12.50" in a culture that uses a dot, because the null
                // provider means the current culture.
                arrConteudoColuna = returnQuery.Select(l => l.Values.Skip(2).Select((v, j) => v is IFormattable f && !string.IsNullOrEmpty(formatos.ElementAtOrDefault(j)) ? f.ToString(formatos[j], null) : v).ToArray()).ToArray().ImperativeConvert();
                // Count comes from the list, so the rows are not enumerated again.
                qtdeOcorr = returnQuery.Count.ToString();
                return 0;
            }
            catch (ExceptionSig ex)
            {
                msgRet = ex.Message;
                return 10;
            }
            catch (Exception ex)
            {
                msgRet = new DatabaseLog().GravaLog("Não foi possível realizar a busca dos dados", ex, conectadb, usuarioId);
                return 10;
            }
        }
    }
}
