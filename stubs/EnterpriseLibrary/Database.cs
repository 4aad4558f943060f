// Stand-in for Microsoft.Practices.EnterpriseLibrary.Data (not served): the members the parts call,
// handing on to MySqlConnector against MariaDB, which stands in for SQL Server and Oracle.
using System;
using System.Configuration;
using System.Data;
using System.Data.Common;
using MySqlConnector;

namespace Microsoft.Practices.EnterpriseLibrary.Data
{
    public abstract class Database
    {
        readonly string connectionString;

        protected Database(string connectionString) { this.connectionString = connectionString; }

        /// <summary>
        /// Every Database here, SqlDatabase and OracleDatabase alike, opens a MySqlConnection,
        /// while the library's subclasses open their own provider's connection.
        /// </summary>
        public DbConnection CreateConnection() => new MySqlConnection(connectionString);

        public DbCommand GetStoredProcCommand(string storedProcedureName) =>
            new MySqlCommand(storedProcedureName) { CommandType = CommandType.StoredProcedure };

        public DbCommand GetSqlStringCommand(string query) => new MySqlCommand(query);

        public void AddInParameter(DbCommand command, string name, DbType dbType, object value)
        {
            DbParameter parameter = command.CreateParameter();
            parameter.ParameterName = name;
            parameter.DbType = dbType;
            parameter.Value = value ?? DBNull.Value;
            command.Parameters.Add(parameter);
        }

        public IDataReader ExecuteReader(DbCommand command)
        {
            DbConnection connection = CreateConnection();
            connection.Open();
            command.Connection = connection;
            return command.ExecuteReader(CommandBehavior.CloseConnection);
        }

        public int ExecuteNonQuery(DbCommand command)
        {
            using (DbConnection connection = CreateConnection())
            {
                connection.Open();
                command.Connection = connection;
                return command.ExecuteNonQuery();
            }
        }

        public DataSet ExecuteDataSet(DbCommand command)
        {
            var dataSet = new DataSet();
            using (DbConnection connection = CreateConnection())
            {
                command.Connection = connection;
                new MySqlDataAdapter((MySqlCommand)command).Fill(dataSet);
            }
            return dataSet;
        }
    }

    public static class DatabaseFactory
    {
        /// <summary>The connection string named by &lt;dataConfiguration defaultDatabase="..."/&gt; in the caller's config.</summary>
        public static Database CreateDatabase()
        {
            var name = ((Configuration.DatabaseSettings)ConfigurationManager.GetSection("dataConfiguration")).DefaultDatabase;
            // Every named connection string yields a SqlDatabase here, whatever its providerName;
            // Enterprise Library picks the Database subclass from that providerName.
            return new Sql.SqlDatabase(ConfigurationManager.ConnectionStrings[name].ConnectionString);
        }
    }
}

namespace Microsoft.Practices.EnterpriseLibrary.Data.Configuration
{
    /// <summary>The config section &lt;dataConfiguration defaultDatabase="..."/&gt;.</summary>
    public class DatabaseSettings : ConfigurationSection
    {
        [ConfigurationProperty("defaultDatabase")]
        public string DefaultDatabase => (string)this["defaultDatabase"];
    }
}

namespace Microsoft.Practices.EnterpriseLibrary.Data.Sql
{
    public class SqlDatabase : Database
    {
        public SqlDatabase(string connectionString) : base(connectionString) { }
    }
}

namespace Microsoft.Practices.EnterpriseLibrary.Data.Oracle
{
    public class OracleDatabase : Database
    {
        public OracleDatabase(string connectionString) : base(connectionString) { }
    }
}
