using System.Data;
using Meta;
using Npgsql;

namespace MetaAdapter.Dbs.RedShift
{
    public class RedShiftConn : Conn
    {
        public RedShiftConn(ConnInfo info)
        {
            // The info must be set before BuildConnectionString runs, because that method reads
            // it.
            ConnectionInfo = info;
            string strConn = BuildConnectionString();
            NativeConnection = new NpgsqlConnection(strConn);
        }

        protected sealed override string BuildConnectionString()
        {
            // Null info gives an empty connection string.
            if (ConnectionInfo == null)
            {
                return string.Empty;
            }

            int port = ConnectionInfo.UseSsh ? ConnectionInfo.SshLocalForwardingPort : ConnectionInfo.Port;
            return BuildConnectionString(ConnectionInfo.UseSsh ? "127.0.0.1" : ConnectionInfo.Server, port, ConnectionInfo.Username, ConnectionInfo.Password, ConnectionInfo.Database, ConnectionInfo.Encrypted, ConnectionTimeoutSeconds, CommandTimeoutSeconds);
        }

        private static string BuildConnectionString(string server, int port, string userName, string password, string database, bool isEncrypted, int connectionTimeout, int commandTimeout)
        {
            // SSL is required when Encrypted is set and only preferred otherwise; KeepAlive sends
            // a TCP keepalive every 30 seconds.
            return new NpgsqlConnectionStringBuilder()
            {
                Host = server,
                Port = port,
                Username = userName,
                Password = password,
                Database = database,
                Timeout = connectionTimeout,
                CommandTimeout = commandTimeout,
                KeepAlive = 30,
                SslMode = isEncrypted ? SslMode.Require : SslMode.Prefer
            }.ConnectionString;
        }

        public NpgsqlConnection NativeConnection
        {
            // Casts the base DbConnection, so it throws if a different connection type was stored
            // there.
            get => (NpgsqlConnection)DbConnection;
            set => DbConnection = value;
        }

        public override IDataReader DataReader(string sql)
        {
            var cmd = new NpgsqlCommand(sql, NativeConnection) { CommandTimeout = CommandTimeoutSeconds };
            // Uses default command behaviour; the overload below lets callers pass another
            // behaviour, such as SequentialAccess.
            return cmd.ExecuteReader(CommandBehavior.Default);
        }

        public IDataReader DataReader(string sql, CommandBehavior behavior)
        {
            var cmd = new NpgsqlCommand(sql, NativeConnection) { CommandTimeout = CommandTimeoutSeconds };
            return cmd.ExecuteReader(behavior);
        }
    }
}
