/*
 * Opens Teradata connections and runs SQL on them. The constructor stores the connection info,
 * builds an encrypted connection string from it and wraps that string in a TdConnection. Each
 * reader call then creates a new command on that connection with the configured command timeout.
 */
using System.Data;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Teradata.Client.Provider;

namespace MetaAdapter.Dbs.Teradata
{
    public class TeradataConn : Conn
    {
        public TeradataConn(ConnInfo info)
        {
            // This is set first because BuildConnectionString reads ConnectionInfo.
            ConnectionInfo = info;
            string connString = this.BuildConnectionString();
            Connection_set(new TdConnection(connString));
        }

        protected sealed override string BuildConnectionString()
        {
            int port = ConnectionInfo.UseSsh ? ConnectionInfo.SshLocalForwardingPort : ConnectionInfo.Port;
            return TeradataConn.CreateConnectionString(server: ConnectionInfo.UseSsh ? "127.0.0.1" : ConnectionInfo.Server, port: port, username: ConnectionInfo.Username, password: ConnectionInfo.Password, database: ConnectionInfo.Database, connectTimeout: this.ConnectionTimeoutSeconds, commandTimeout: this.CommandTimeoutSeconds);
        }

        internal static string CreateConnectionString(string server, int port, string username, string password, string database, int connectTimeout, int commandTimeout)
        {
            // Data encryption is always switched on; both timeouts are passed through in seconds.
            var connectionString = new TdConnectionStringBuilder()
            {
                DataSource = server,
                PortNumber = port,
                UserId = username,
                Password = password,
                Database = database,
                ConnectionTimeout = connectTimeout,
                CommandTimeout = commandTimeout,
                DataEncryption = true
            };
            return connectionString.ConnectionString;
        }

        /// <summary>
        /// Casts the base DbConnection, which the constructor set to a TdConnection.
        /// </summary>
        private TdConnection Connection => (TdConnection)this.DbConnection;
        private void Connection_set(TdConnection value) => DbConnection = value;

        public override IDataReader DataReader(string sql)
        {
            return new TdCommand(sql, Connection) { CommandTimeout = CommandTimeoutSeconds }.ExecuteReader();
        }

        public IDataReader DataReader(string sql, CommandBehavior behavior)
        {
            return new TdCommand(sql, Connection) { CommandTimeout = CommandTimeoutSeconds }.ExecuteReader(behavior);
        }
    }
}
