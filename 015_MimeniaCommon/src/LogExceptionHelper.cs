/*
 * Writes an exception to the database for the application named in appSettings, using a stored
 * procedure that receives the application name and the error text. Each call opens and closes its
 * own connection.
 */
using System;
using Microsoft.Practices.EnterpriseLibrary.Data;
using System.Configuration;
using System.Data;
using System.Data.Common;

namespace Mimenia.Common
{
    public class LogExceptionHelper
    {
        /// <summary>
        /// Requires the Mimenia.Common.ApplicationName app setting and a non-null exception;
        /// either missing throws before touching the database.
        /// </summary>
        public static void LogApplicationError(Exception e, string source)
        {
            string applicationName = ConfigurationManager.AppSettings["Mimenia.Common.ApplicationName"];

            if (string.IsNullOrEmpty(applicationName))
                throw new ArgumentException("Não foi encontrada a chave de configuração Mimenia.Common.ApplicationName no appSettings do Web.Config");

            if (e == null)
                throw new ArgumentNullException("e", "Parâmetro nulo");
            
            // With no name given, the Enterprise Library factory builds the database set as the
            // default in configuration.
            Database db = DatabaseFactory.CreateDatabase();

            using (DbConnection connection = db.CreateConnection())
            {
                connection.Open();   
                string SP_CONSULTA = "SP_ECR_INC_LOG_ERRO_APLICACAO";

                DbCommand dbCommand = db.GetStoredProcCommand(SP_CONSULTA);
                db.AddInParameter(dbCommand, "@AppName", DbType.String, applicationName);
                // GetBaseException follows the InnerException chain to the innermost exception, so
                // only that error's type, message and stack trace are stored.
                db.AddInParameter(dbCommand, "@MsgErro", DbType.String, e.GetBaseException().ToString());
                db.ExecuteNonQuery(dbCommand);
                connection.Close();
            }
        }
    }

}
