/*
 * Base for repositories that creates, opens and caches one connection per instance, taking its
 * settings from the config file or from Globals.
 */
using System;
using System.Configuration;
using System.Data;
using Dapper;

namespace E047CCE.Repository
{
    public abstract class RepositoryBase
    {

        #region Fields
        protected const string _n = "\n";
        protected int _usuarioId;
        protected string _connectionString;
        protected string _providerName;
        protected IDbConnection _connection;
        #endregion

        #region Properties
        internal IDbConnection GetConnection()
        {
            // A cached connection is reused while it exists and still has a connection string;
            // otherwise a new one is built.
            if (_connection == null || string.IsNullOrWhiteSpace(_connection.ConnectionString))
            {
                // A "DefaultConnection" config entry wins over the values copied from Globals.
                var connSettings = ConfigurationManager.ConnectionStrings["DefaultConnection"] ?? new ConnectionStringSettings("Default", _connectionString, _providerName);

                // A provider name containing "Oracle" in any case selects OracleConnection,
                // anything else SqlConnection; " U:" and _usuarioId are appended, so 12 gives "...
                // U:12".
                if (connSettings.ProviderName.IndexOf("Oracle", StringComparison.InvariantCultureIgnoreCase) == -1)
                    _connection = new System.Data.SqlClient.SqlConnection(connSettings.ConnectionString + " U:" + _usuarioId.ToString());
                else
                    _connection = new System.Data.OracleClient.OracleConnection(connSettings.ConnectionString + " U:" + _usuarioId.ToString());

                _connection.Open();
                // The empty transaction is committed at once; on SQL Server the read-uncommitted
                // level it sets stays on the session for later queries.
                _connection.BeginTransaction(IsolationLevel.ReadUncommitted).Commit();

                return _connection;
            }
            return _connection;
        }
        internal void SetConnection(IDbConnection value)
        {
            _connection = value;
        }
        #endregion

        #region Ctors
        public RepositoryBase()
        {
            _connectionString = Helpers.Globals.ConnectionString;
            _providerName = Helpers.Globals.ProviderName;
            // This Dapper setting is static and global; it maps columns such as
            // Tab_Parametro_Sistema_Id to members without underscores.
            DefaultTypeMap.MatchNamesWithUnderscores = true;
        }

        public RepositoryBase(IDbConnection connection)
        {
            _connection = _connection ?? connection;
            DefaultTypeMap.MatchNamesWithUnderscores = true;
        }
        #endregion
    }
}
