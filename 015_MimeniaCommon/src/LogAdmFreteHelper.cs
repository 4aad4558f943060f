using System;
using System.Data;
using System.Data.Common;
using System.Xml;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Mimenia.Common
{
    /// <summary>
    /// GRAVA O LOG DE COMUNICAÇÃO COM ADMINISTRADORAS DE FRETE
    /// </summary>
    public class LogAdmFreteHelper
    {
        /// <summary>
        /// Public so callers can read or adjust the settings; each call to GravarLogAdmFrete
        /// overwrites the connection string, database and user.
        /// </summary>
        public DatabaseSettings databaseSettings;

        /// <summary>
        /// Construtor
        /// </summary>
        public LogAdmFreteHelper()
        {
            this.databaseSettings = new DatabaseSettings();
        }

        /// <summary>
        /// Gravar Log Adm Frete
        /// </summary>
        /// <param name="TAB_TIPO_ADM_FRETE_ID">ID do tipo de log adm frete</param>
        /// <param name="MENSAGEM">Mensagem descritiva do tipo de log adm frete</param>
        /// <param name="REGISTRO_ID">ID do registro que esta sendo incluido/atualizado/excluido</param>
        /// <param name="TABELA_SISTEMA_ID">ID da tabela que o Registro_id está se referindo</param>
        /// <param name="TAB_METODO_ADM_FRETE_ID">ID do metodo de adm frete</param>
        /// <param name="xmlIn">Parametros de entrada que estão sendo passados pelo metodo da adm frete</param>
        /// <param name="xmlOut">Parametros de saida que estão sendo retornados pelo metodo da adm frete</param>
        /// <param name="dataBase">Base que esta sendo usada</param>
        /// <param name="usuarioId">Usuario de internet logado</param>
        public void GravarLogAdmFrete(int TAB_TIPO_ADM_FRETE_ID, string MENSAGEM, int REGISTRO_ID, 
                                    int TABELA_SISTEMA_ID, int TAB_METODO_ADM_FRETE_ID, XmlNode xmlIn, 
                                    XmlNode xmlOut, string conectionString, DatabaseEnum dataBase, int usuarioId)
        {
            // Every failure, including connection and procedure errors, is discarded, so a failed
            // log write never reaches the caller.
            try
            {
                //setando propriedades
                this.databaseSettings.ConnectionString = conectionString;
                this.databaseSettings.Database = dataBase;
                this.databaseSettings.UsuarioInternetID = usuarioId;
                
                //criando conexão de acordo com a base de dados
                Database db;

                // A non-empty connection string builds the database from these settings; an empty
                // one uses the default database from configuration. A null string also takes the
                // first branch.
                if (conectionString != "")
                    db = databaseSettings.CreateDatabase();
                else
                    db = DatabaseFactory.CreateDatabase();
                
                using (DbConnection connection = db.CreateConnection())
                {
                    // The connection is opened and closed around the call; the command itself is
                    // run by the Database object.
                    connection.Open();

                    //procedure a ser executada
                    string SP_CONSULTA = "SP_ECR_GRA_LOG_ADM_FRETE";
                    DbCommand dbCommand = db.GetStoredProcCommand(SP_CONSULTA);

                    //setando parametro de entrada
                    db.AddInParameter(dbCommand, "@IN_TAB_TIPO_ADM_FRETE_ID", DbType.Int32, DBHelper.Null(TAB_TIPO_ADM_FRETE_ID));
                    db.AddInParameter(dbCommand, "@IN_MENSAGEM", DbType.String, DBHelper.Null(MENSAGEM));
                    db.AddInParameter(dbCommand, "@IN_REGISTRO_ID", DbType.Int32, DBHelper.Null(REGISTRO_ID));
                    db.AddInParameter(dbCommand, "@IN_TABELA_SISTEMA_ID", DbType.Int32, DBHelper.Null(TABELA_SISTEMA_ID));
                    db.AddInParameter(dbCommand, "@IN_TAB_METODO_ADM_FRETE_ID", DbType.Int32, DBHelper.Null(TAB_METODO_ADM_FRETE_ID));
                    
                    String paramXmlIn = "";
                    if (xmlIn != null)
                    {
                        paramXmlIn = xmlIn.OuterXml;
                        // The XML travels as a .NET (UTF-16) string, so the declared encoding is
                        // rewritten to match. The replacement covers the whole text, so these
                        // words inside element content change too.
                        paramXmlIn = paramXmlIn.Replace("utf-8", "utf-16");
                        paramXmlIn = paramXmlIn.Replace("Windows-1252", "utf-16");
                    }

                    // With no output XML the empty string becomes NULL through DBHelper.Null.
                    String paramXmlOut = "";
                    if (xmlOut != null)
                    {
                        paramXmlOut = xmlOut.OuterXml;
                        paramXmlOut = paramXmlOut.Replace("utf-8", "utf-16");
                        paramXmlOut = paramXmlOut.Replace("Windows-1252", "utf-16");
                    }

                    //parametro de entrada Admin.Frete
                    db.AddInParameter(dbCommand, "IN_PARAMETRO_XML_IN", DbType.String, DBHelper.Null(paramXmlIn));
                    db.AddInParameter(dbCommand, "IN_PARAMETRO_XML_OUT", DbType.String, DBHelper.Null(paramXmlOut));

                    //executa a procedure
                    db.ExecuteNonQuery(dbCommand);
                    connection.Close();
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
