/*
 * Wraps an Advantage AdsConnection. The constructor builds a connection string from the ConnInfo
 * and stores the connection in the base DbConnection, and the typed property reads it back through
 * a cast. Readers run with the base command timeout.
 */
using System.Data;
using Advantage.Data.Provider;
using Meta;

namespace MetaAdapter.Dbs.Advantage;

public class AdvantageConn : Conn
{
    public AdvantageConn(ConnInfo info)
    {
        ConnectionInfo = info;

        // ConnectionInfo has to be assigned before this call because BuildConnectionString reads
        // it.
        string connString = BuildConnectionString();

        NativeConnection = new AdsConnection(connString);
    }
    public new AdsConnection NativeConnection
    {
        get => (AdsConnection)DbConnection;
        set => DbConnection = value;
    }

    public override IDataReader DataReader(string sql)
    {
        return new AdsCommand(sql, NativeConnection)
        {
            CommandTimeout = CommandTimeoutSeconds
        }
            .ExecuteReader();
    }

    /// <summary>
    /// Being sealed, this override cannot be replaced by a subclass, so the constructor's call
    /// always runs this version.
    /// </summary>
    protected sealed override string BuildConnectionString()
    {
        // Each flag adds its fragment only when set; a null part interpolates as empty text.
        string?
          localPart = ConnectionInfo.AdvantageIsLocal ? StringResolver.GetString(1332243411) : null,
          exclusivePart = ConnectionInfo.AdvantageExclusiveFileLock ? StringResolver.GetString(1332243444) : null;
        return $@"{StringResolver.GetString(1332243329)}{QuoteValue(ConnectionInfo.Database)}{StringResolver.GetString(1332243372)}{QuoteValue(ConnectionInfo.Username)}{StringResolver.GetString(1332243389)}{QuoteValue(ConnectionInfo.Password)}{StringResolver.GetString(1332242510)}{localPart}{exclusivePart}";
    }
}
