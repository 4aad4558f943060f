/*
 * Reads one system setting by its numeric id from TAB_PARAMETRO_SISTEMA, using the shared static
 * DatabaseSettings when it is set or the configured default database otherwise.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;

namespace Mimenia.Common
{
    public static class ParametroHelper
    {
        public static DatabaseSettings DatabaseSettings;

        /// <summary>
        /// Consulta PARAMETRO_SISTEMA
        /// </summary>
        /// <param name="codigo">Codigo de Controle</param>
        /// <returns>Valor da Configuração</returns>
        public static string ConsultarParametro(long codigo)
        {
            try
            {
                // A zero id throws here, but the catch below turns this, like any other failure,
                // into an empty string, so callers get "" both for a missing setting and for an
                // error.
                if (codigo == 0)
                {
                    throw new Exception("Informe um parâmetro para consulta.");
                }

                string retorno = "";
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
                    string sqlCommand = @"SELECT PARAMETRO FROM TAB_PARAMETRO_SISTEMA WHERE TAB_PARAMETRO_SISTEMA_ID = " + codigo;
                    DbCommand dbCommand = db.GetSqlStringCommand(sqlCommand);
                    using (IDataReader reader = db.ExecuteReader(dbCommand))
                    {
                        // Only the first matching row is read; with no row, the result stays "".
                        if (reader.Read())
                        {
                            retorno = DBHelper.ToString(reader["PARAMETRO"]);
                        }
                    }
                    connection.Close();
                }
                return retorno;
            }
            catch (Exception)
            {
                return "";
            }
        }
    }
}
