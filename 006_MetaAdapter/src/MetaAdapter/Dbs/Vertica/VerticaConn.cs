/*
 * Wraps a Vertica connection. It builds its connection string through VerticaServer from the
 * stored ConnInfo and runs queries as data readers on the shared VerticaConnection.
 */
using System.Data;
using Meta;
using Vertica.Data.VerticaClient;

namespace MetaAdapter.Dbs.Vertica;

public class VerticaConn : Conn
{
    public VerticaConn(ConnInfo info)
    {
        ConnectionInfo = info;
        DbConnection = new VerticaConnection();
    }

    protected sealed override string BuildConnectionString()
    {
        return VerticaServer.GetConnectionString(ConnectionInfo);
    }

    private VerticaConnection Connection => (VerticaConnection)DbConnection;

    public override IDataReader DataReader(string sql)
    {
        // Each call makes a new command bound to the same connection with the configured timeout;
        // the overload below also passes a CommandBehavior.
        var cmd = new VerticaCommand(sql, Connection)
        {
            CommandTimeout = CommandTimeoutSeconds
        };
        return cmd.ExecuteReader();
    }

    public IDataReader DataReader(string sql, CommandBehavior behavior)
    {
        var cmd = new VerticaCommand(sql, Connection)
        {
            CommandTimeout = CommandTimeoutSeconds
        };
        return cmd.ExecuteReader(behavior);
    }
}
