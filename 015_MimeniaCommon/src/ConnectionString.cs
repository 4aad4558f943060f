using System;
using Microsoft.Practices.EnterpriseLibrary.Data.Oracle;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using Microsoft.Practices.EnterpriseLibrary.Data;


namespace Mimenia.Common
{
    /// <summary>
    /// Classe que guarda os enumeradores referentes aos banco de dados disponiveis no sistema.
    /// </summary>
    public enum DatabaseEnum
    {
        SQLSERVER,
        ORACLE
    }

    public class DatabaseSettings
    {
        ///<summary>
        /// Define o tipo de banco de dados que a aplicação esta conectada.
        ///</summary>
        ///<returns>Retorna uma enumerável que define o banco de dados.</returns> 
        public DatabaseEnum Database;

        /// <summary>
        /// String de conexão com o banco de dados
        /// </summary>
        /// <returns>Retorna a string de conexão com DBMS</returns>
        public string ConnectionString;

        /// <summary>
        /// USUARIO_ID referente ao sistema Internet
        /// </summary>
        /// <returns>USUARIO_ID referente ao sistema Internet</returns> 
        public int UsuarioInternetID;


        /// <summary>
        /// Método responsável por criar a instância do objeto de conexão.
        /// </summary>
        /// <returns>Retorna a instância de um objeto de conexão.</returns>
        public Database CreateDatabase()
        {
            if (ConnectionString == null)
                throw new Exception("ConnectionString não definida");

            if (this.Database == DatabaseEnum.ORACLE)
            {
                return new OracleDatabase(ConnectionString);
            }
            return new SqlDatabase(ConnectionString);
        }
    }
}
