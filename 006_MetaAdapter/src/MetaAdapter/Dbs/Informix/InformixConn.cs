/*
 * Holds an IBM Db2 provider connection for Informix servers and runs readers on it with the base
 * command timeout. The connection string has the form Server=host:port, followed by the database
 * and credentials.
 */
using System.Data;
using IBM.Data.Db2;
using Meta;

namespace MetaAdapter.Dbs.Informix;

public class InformixConn : Conn
{
    public InformixConn(ConnInfo info)
    {
        ConnectionInfo = info;
        DbConnection = new DB2Connection();
    }

    protected sealed override string BuildConnectionString()
    {
        // With SSH tunnelling the client connects to the loopback address on the local forwarding
        // port; otherwise it connects directly to the configured server and port.
        var port = ConnectionInfo.UseSsh
            ? ConnectionInfo.SshLocalForwardingPort
            : ConnectionInfo.Port;

        var server = ConnectionInfo.UseSsh
            ? "127.0.0.1"
            : ConnectionInfo.Server;

        return $"Server={server}:{port};Database={ConnectionInfo.Database};" +
               $"UID={ConnectionInfo.Username};PWD={ConnectionInfo.Password};";
    }

    #region Native Provider

    private DB2Connection NativeConnection => (DB2Connection)DbConnection;

    public override IDataReader DataReader(string sql)
    {
        return new DB2Command(sql, NativeConnection){CommandTimeout = CommandTimeoutSeconds}.ExecuteReader();
    }

    public IDataReader DataReader(string sql, CommandBehavior behavior)
    {
        return new DB2Command(sql, NativeConnection){CommandTimeout = CommandTimeoutSeconds}
            .ExecuteReader(behavior);
    }

    #endregion Native Provider
}
