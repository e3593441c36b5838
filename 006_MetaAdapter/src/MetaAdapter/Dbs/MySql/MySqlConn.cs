/*
 * One MySqlConnector connection whose connection string is built from the stored
 * ConnInfo, through an SSH tunnel when one is set. Local infile is allowed, because the bulk loader
 * streams rows with LOAD DATA LOCAL INFILE, and zero dates are kept for GetValueSource to map.
 */
using System.Data;
using Meta;
using MySqlConnector;

namespace MetaAdapter.Dbs.MySql;

public class MySqlConn : Conn
{
    public MySqlConn(ConnInfo info)
    {
        ConnectionInfo = info;
        DbConnection = new MySqlConnection(BuildConnectionString());
    }

    protected sealed override string BuildConnectionString() =>
        GetConnectionString(ConnectionInfo, ConnectionTimeoutSeconds, CommandTimeoutSeconds);

    /// <summary>The connection string for the settings, with the connect and command timeouts in seconds (0: none).</summary>
    public static string GetConnectionString(ConnInfo info, int connectionTimeout, int commandTimeout)
    {
        var builder = new MySqlConnectionStringBuilder
        {
            Server = info.UseSsh ? "127.0.0.1" : info.Server ?? "localhost",
            Port = (uint)(info.UseSsh ? info.SshLocalForwardingPort : info.Port > 0 ? info.Port : 3306),
            Database = info.Database ?? string.Empty,
            UserID = info.Username ?? string.Empty,
            Password = info.Password ?? string.Empty,
            ConnectionTimeout = (uint)Math.Max(connectionTimeout, 0),
            DefaultCommandTimeout = (uint)Math.Max(commandTimeout, 0),
            AllowLoadLocalInfile = true,
            AllowZeroDateTime = true,
            AllowUserVariables = true,
            Pooling = false
        };
        if (!string.IsNullOrEmpty(info.Charset)) builder.CharacterSet = info.Charset;
        return builder.ConnectionString;
    }

    public override IDataReader DataReader(string sql) =>
        new MySqlCommand(sql, (MySqlConnection)DbConnection) { CommandTimeout = CommandTimeoutSeconds }.ExecuteReader();
}
