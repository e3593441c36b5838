/*
 * Wraps a NuoDB client connection in the tool's Conn base. The constructor stores the connection
 * info and installs a new, unopened NuoDbConnection. Queries run through DataReader with the
 * shared command timeout. The connection string is built from the server, port, database and
 * credentials by NuoDbServer.GetConnectionString.
 */
using Meta;
using System.Data;
using System.Data.Common;
using global::NuoDb.Data.Client;

namespace MetaAdapter.Dbs.NuoDb
{
    public class NuoDbConn : Conn
    {
        public NuoDbConn(ConnInfo info)
        {
            ConnectionInfo = info;
            this.SetConnection(new NuoDbConnection());
        }

        private NuoDbConnection GetConnection()
        {
            // Casts the base DbConnection, which the constructor always sets to a NuoDbConnection.
            return (NuoDbConnection)DbConnection;
        }

        private void SetConnection(NuoDbConnection value)
        {
            DbConnection = value;
        }

        public override IDataReader DataReader(string sql)
        {
            // The command uses the connection set in the constructor, so that connection must
            // already be open before a reader is requested.
            DbCommand command = new NuoDbCommand(sql, this.GetConnection());
            command.CommandTimeout = CommandTimeoutSeconds;
            return command.ExecuteReader();
        }

        protected override string BuildConnectionString()
        {
            return NuoDbServer.GetConnectionString(
                    ConnectionInfo.Server,
                    ConnectionInfo.Port,
                    ConnectionInfo.Database,
                    ConnectionInfo.Username,
                    ConnectionInfo.Password);
        }
    }
}
