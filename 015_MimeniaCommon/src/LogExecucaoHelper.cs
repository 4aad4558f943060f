using System;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using System.Data;
using System.Data.Common;
using System.Xml;

namespace Mimenia.Common
{
    /// <summary>
    /// Classe para Gravação de Log de Execução das Rotinas do Sistema
    /// </summary>
    public class LogExecucaoHelper
    {
        public string NomeBatch;
        public int UsuarioId;
        public int FuncaoId;
        public string FlagLogarErro = "N";
        public string Mensagem;
        public XmlNode XmlIn;
        public XmlNode XmlOut;
        public int TabTipoMsgId;

        /// <summary>
        /// Grava o log de Execução do Batch. 
        /// Este método grava o log de todas as chamadas do batch, com o motivo da chamada (ex: Iniciou rotina, terminou rotina ou ocorreu um erro)
        /// </summary>
        public void GravarLogExecucao()
        {
            try
            {
                Database db = DatabaseFactory.CreateDatabase();

                using (DbConnection connection = db.CreateConnection())
                {
                    connection.Open();
                    string storedProcedure = "SP_ECR_GRA_LOG_EXECUCAO";
                    DbCommand dbCommand = db.GetStoredProcCommand(storedProcedure);
                    db.AddInParameter(dbCommand, "IN_NOME_BATCH", DbType.String, DBHelper.Null(NomeBatch));
                    db.AddInParameter(dbCommand, "IN_USUARIO_ID", DbType.Int32, DBHelper.Null(UsuarioId));
                    db.AddInParameter(dbCommand, "IN_FUNCAO_ID", DbType.Int32,DBHelper.Null(FuncaoId));
                    db.AddInParameter(dbCommand, "IN_MENSAGEM", DbType.String, DBHelper.Null(Mensagem));

                    string xmlIn = "";
                    if (XmlIn != null)
                    {
                        xmlIn = XmlIn.OuterXml;
                        xmlIn = xmlIn.Replace("utf-8", "utf-16");
                        xmlIn = xmlIn.Replace("Windows-1252", "utf-16");
                    }

                    string xmlOut = "";
                    if (XmlOut != null)
                    {
                        xmlOut = XmlOut.OuterXml;
                        xmlOut = xmlOut.Replace("utf-8", "utf-16");
                        xmlOut = xmlOut.Replace("Windows-1252", "utf-16");
                    }

                    db.AddInParameter(dbCommand, "IN_PARAMETRO_XML_IN", DbType.String, DBHelper.Null(xmlIn));
                    db.AddInParameter(dbCommand, "IN_PARAMETRO_XML_OUT", DbType.String, DBHelper.Null(xmlOut));

                    db.AddInParameter(dbCommand, "IN_TAB_TIPO_MSG_ID", DbType.Int32, DBHelper.Null(TabTipoMsgId));
                    db.AddInParameter(dbCommand, "IN_FLAG_LOGAR_ERRO", DbType.String, DBHelper.Null(FlagLogarErro));

                    db.ExecuteNonQuery(dbCommand);
                    connection.Close();
                }
            }
            catch (Exception)
            {
                //Caso não exista o View, irá retornar exceção.
                //Não faz tratativa pq a rotina de criar log, gera exceção
            }
        }




    }
}
