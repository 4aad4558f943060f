/*
 * Reads and updates job generator log rows through three stored procedures, and each call opens
 * its own connection for a single command. All three methods choose the database the same way:
 * when the shared static DatabaseSettings is set, its CreateDatabase builds an Oracle or SQL
 * Server database from its ConnectionString; otherwise the configured default database is used.
 * BuscarLogGerador returns a LOG_GERADOR_ID, and LerTxtQuery and AtualizaLogGerador each take such
 * an id. The code enforces no order between these calls.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;

using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using System.Web;

namespace Mimenia.Common
{
    public static class LogGeradorHelper
    {
        /// <summary>
        /// Every method of this class reads this field. Set it before calling them to send all
        /// calls to another database, or leave it null to use the configured default.
        /// </summary>
        public static DatabaseSettings DatabaseSettings;

        /// <summary>
        /// AtualizaLogGerador sends these as their numbers in IN_TAB_STATUS_JOB_ID, so the stored
        /// value depends on the numbers, not the names.
        /// </summary>
        public enum TabStatusJobId 
        {
	        ESPERA = 1,
            PROCESSANDO = 2,
            FALHA = 3,
            OK = 4,
            AGUARDANDO_PROCESSAMENTO = 5,
            REPROCESSAMENTO = 6
        }


        /// <summary>
        /// Returns the LOG_GERADOR_ID that SP_ECR_BUSCA_LOG_GERADOR01 yields for the function, or 0
        /// when it yields no row.
        /// </summary>
        public static int BuscarLogGerador(long funcaoId)
        {
            try
            {


                // A zero funcaoId is rejected before any database or connection is created.
                if (funcaoId == 0)
                {
                    throw new Exception("Informe uma função para consulta.");
                }

                int retorno = 0;
                Database db = null;
                if (DatabaseSettings == null)
                {
                    db = DatabaseFactory.CreateDatabase();
                }
                else
                {
                    db = DatabaseSettings.CreateDatabase();
                }


                using (DbConnection connection = db.CreateConnection())
                {
                    connection.Open();
                    string storedProcedure = "SP_ECR_BUSCA_LOG_GERADOR01";
                    DbCommand dbCommand = db.GetStoredProcCommand(storedProcedure);
                    // The parameter is declared Int32, so the long funcaoId is narrowed through
                    // DBHelper.ToInt32 before it is sent.
                    db.AddInParameter(dbCommand, "IN_FUNCAO_ID", DbType.Int32, DBHelper.ToInt32(funcaoId));

                    using (IDataReader reader = db.ExecuteReader(dbCommand))
                    {
                        // Each row overwrites retorno, so with several rows the last row's id is
                        // returned; with none, the initial 0 is returned.
                        while (reader.Read())
                        {
                            retorno = DBHelper.ToInt32(reader["LOG_GERADOR_ID"]);
                        }
                    }
                    connection.Close();
                }
                return retorno;


            }
            catch (Exception erro) {     throw erro;}
        }



        #region LerTxtQuery

        /// <summary>
        /// Consulta LOG_GERADOR
        /// </summary>
        /// <param name="logGeradorId">Codigo do LOG_GERADOR</param>
        /// <returns>Valores da TXT_QUERY</returns>
        public static System.Array LerTxtQuery(long logGeradorId)
        {
            try
            {
                // Zero counts as no id given; the catch below rethrows this exception to the
                // caller.
                if (logGeradorId == 0)
                {
                    throw new Exception("Informe uma log_gerador para consulta.");
                }

                Database db = null;
                string retorno = "";
                if (DatabaseSettings == null)
                {
                    db = DatabaseFactory.CreateDatabase();
                }
                else
                {
                    db = DatabaseSettings.CreateDatabase();
                }

                using (DbConnection connection = db.CreateConnection())
                {
                    connection.Open();
                    string storedProcedure = "SP_ECR_TXT_QUERY_LOG_GERADOR01";
                    DbCommand dbCommand = db.GetStoredProcCommand(storedProcedure);
                    db.AddInParameter(dbCommand, "IN_LOG_GERADOR_ID", DbType.Int64, DBHelper.ToInt64(logGeradorId));

                    using (IDataReader reader = db.ExecuteReader(dbCommand))
                    {                        
                        // Only the first row is used; any further rows are ignored.
                        if (reader.Read())
                        {
                            retorno = DBHelper.ToString(reader["TXT_QUERY"]);
                        }
                    }
                    connection.Close();
                }

                // Each '__' is first turned into '#' and the text is then split on '#', so any '#'
                // already in the text also splits it. For example, 'A__B__C' gives {"A","B","C"},
                // and 'A#B__C' also gives three parts. An empty text, including the case where no
                // row came back, returns null instead of an array.
                if (retorno != "")
                {
                    return retorno.Replace("__", "#").Split(char.Parse("#"));
                }
                return null;
            }
            catch (Exception erro)
	        {
                throw erro;
	        }
            
        }
        #endregion


        #region AtualizaLogGerador

        /// <summary>
        /// Atualiza o status do LOG_GERADOR
        /// </summary>
        /// <param name="logGeradorId">Codigo do LOG_GERADOR</param>
        /// <param name="tabStatusJobId">Novo status do job</param>
        public static void AtualizaLogGerador(long logGeradorId, TabStatusJobId tabStatusJobId)
        {
            try
            {
                if (logGeradorId == 0)
                {
                    throw new Exception("Informe uma log_gerador para consulta.");
                }
                Database db = null;
                if (DatabaseSettings == null)
                {
                    db = DatabaseFactory.CreateDatabase();
                }
                else
                {
                    db = DatabaseSettings.CreateDatabase();
                }

                using (DbConnection connection = db.CreateConnection())
                {
                    connection.Open();
                    string storedProcedure = "SP_ECR_ATUALIZA_LOG_GERADOR01";
                    DbCommand dbCommand = db.GetStoredProcCommand(storedProcedure);
                    db.AddInParameter(dbCommand, "IN_LOG_GERADOR_ID", DbType.Int64, DBHelper.ToInt64(logGeradorId));
                    // The status goes out as its number; for example, TabStatusJobId.OK is sent as
                    // 4.
                    db.AddInParameter(dbCommand, "IN_TAB_STATUS_JOB_ID", DbType.Int32, DBHelper.ToInt32(tabStatusJobId));
                    db.ExecuteNonQuery(dbCommand);
                    connection.Close();
                }
            }
            catch (Exception erro)
            {
                throw erro;
            }

        }
        #endregion

    }
}
