/*
 * Wraps a SQLBase provider connection for the shared Conn base. The constructor builds the
 * connection string from ConnInfo through GuptaSqlBaseServer and stores the native connection in
 * DbConnection. Readers then run commands on that connection with CommandTimeoutSeconds applied.
 */
using System.Data;
using System.Data.Common;
using Gupta.SQLBase.Data;
using Meta;

namespace MetaAdapter.Dbs.GuptaSqlBase;

public class GuptaSqlBaseConn : Conn
{
    public GuptaSqlBaseConn(ConnInfo info)
    {
        ConnectionInfo = info;
        NativeConnection = new SQLBaseConnection(BuildConnectionString());
    }

    protected sealed override string BuildConnectionString()
    {
        return GuptaSqlBaseServer.GetConnectionString(ConnectionInfo.Server, ConnectionInfo.Database,
            ConnectionInfo.Username, ConnectionInfo.Password, ConnectionInfo.Port, ConnectionTimeoutSeconds);
    }

    /// <summary>
    /// Static form for callers that hold only a ConnInfo, with the connection timeout passed in;
    /// Reconnect uses it with 10 seconds.
    /// </summary>
    public static string BuildConnectionString(ConnInfo info, int connectionTimeout)
    {
        return GuptaSqlBaseServer.GetConnectionString(info.Server, info.Database,
            info.Username, info.Password, info.Port, connectionTimeout);
    }

    #region Native Provider

    /// <summary>
    /// Typed view of DbConnection; setting it replaces the base connection.
    /// </summary>
    public SQLBaseConnection NativeConnection
    {
        get => (SQLBaseConnection)DbConnection;
        set => DbConnection = value;
    }

    public override IDataReader DataReader(string sql)
    {
        return new SQLBaseCommand(sql, NativeConnection){CommandTimeout = CommandTimeoutSeconds}.ExecuteReader();
    }

    public IDataReader DataReader(string sql, CommandBehavior behavior)
    {
        return new SQLBaseCommand(sql, NativeConnection){CommandTimeout = CommandTimeoutSeconds}.ExecuteReader(behavior);
    }

    #endregion Native Provider
}
