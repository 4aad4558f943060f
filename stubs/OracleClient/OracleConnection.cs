// Stand-in for System.Data.OracleClient (Mono's needs Oracle's native client, which can't be had):
// the OracleConnection 002 opens, handing on to MySqlConnector against MariaDB.
using System.Data.Common;
using System.Text.RegularExpressions;
using MySqlConnector;

namespace System.Data.OracleClient
{
    public sealed class OracleConnection : DbConnection
    {
        MySqlConnection inner;

        public OracleConnection(string connectionString) { ConnectionString = connectionString; }

        public override string ConnectionString { get; set; }
        public override string Database => inner?.Database;
        public override string DataSource => inner?.DataSource;
        public override string ServerVersion => inner?.ServerVersion;
        public override ConnectionState State => inner?.State ?? ConnectionState.Closed;

        // The caller tags the string with " U:<user id>"; MariaDB takes no such keyword.
        public override void Open()
        {
            inner = new MySqlConnection(Regex.Replace(ConnectionString, @"\s*U:\d+$", ""));
            inner.Open();
        }

        public override void Close() => inner?.Close();
        public override void ChangeDatabase(string databaseName) => inner.ChangeDatabase(databaseName);
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => inner.BeginTransaction(isolationLevel);
        protected override DbCommand CreateDbCommand() => inner.CreateCommand();

        // As the framework's: a disposed connection has a blank connection string.
        protected override void Dispose(bool disposing)
        {
            if (disposing) inner?.Dispose();
            ConnectionString = "";
            base.Dispose(disposing);
        }
    }
}
