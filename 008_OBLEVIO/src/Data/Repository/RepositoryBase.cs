/*
 * Base for the DAO classes. It keeps the connection string and an optional SET options string and
 * builds a new, already opened connection each time Connection is read. Callers own that
 * connection and must dispose it, as each DAO does with a using block.
 */
using System;
using System.Data;
using System.Data.Odbc;
using System.Data.SqlClient;
using Dapper;

namespace OBLEVIO.Data.Repository
{
    public abstract class RepositoryBase
    {
        protected const string _n = "\n";
        protected string _connectionString;
        protected string _setOptions;

        internal IDbConnection Connection
        {
            get
            {
                // This Dapper setting is process-wide and lets a column such as Data_Log map to a
                // DataLog property.
                DefaultTypeMap.MatchNamesWithUnderscores = true;

                IDbConnection conn;
                // If SqlConnection rejects the connection string, an ODBC connection is built from
                // the same string instead.
                try
                {
                    conn = new SqlConnection(_connectionString);
                }
                catch (Exception)
                {
                    conn = new OdbcConnection(_connectionString);
                }
                
                conn.Open();
                conn.BeginTransaction(IsolationLevel.ReadUncommitted).Commit();
                
                // Runs on every open, before the connection is handed to the caller.
                if (_setOptions != null)
                {
                    IDbCommand cmd = conn.CreateCommand();
                    cmd.CommandText = _setOptions;
                    cmd.ExecuteNonQuery();
                }

                return conn;
            }
        }
    }
}
