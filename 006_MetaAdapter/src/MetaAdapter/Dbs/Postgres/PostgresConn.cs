/*
 * Wraps one Npgsql connection whose connection string is built from the stored ConnInfo, with
 * timeouts, SSL files and an optional SSH tunnel. FromConnString does the reverse, parsing a
 * connection string back into a ConnInfo, and ToSslMode maps the tool's SSL modes onto Npgsql's.
 */
using System.Data;
using System.Runtime.CompilerServices;
using Npgsql;
using Meta;
using Meta.Databases.Postgres;

namespace MetaAdapter.Dbs.Postgres;

public class PostgresConn : Conn
{
    public PostgresConn(ConnInfo info)
    {
        ConnectionInfo = info;
        // ConnectionInfo must be assigned first, because BuildConnectionString reads it.
        NativeConnection = new NpgsqlConnection(BuildConnectionString());
    }

    public NpgsqlConnection NativeConnection
    {
        get => (NpgsqlConnection)DbConnection;
        set => DbConnection = value;
    }

    protected sealed override string BuildConnectionString()
    {
        PostgresConnInfo connInfo = ConnectionInfo.PostgresConnInfo;
        // With pooling off and an idle lifetime of 0, every open creates a new physical
        // connection; keepalive probes are sent every 30 seconds.
        var pgInfo = new NpgsqlConnectionStringBuilder
        {
            Host = connInfo.Server,
            Port = connInfo.Port,
            Database = connInfo.Database,
            Username = connInfo.Username,
            Password = connInfo.Password,
            ClientEncoding = connInfo.CharsetForConnection,
            // Connection and pool settings
            Timeout = ConnectionTimeoutSeconds,                
            CommandTimeout = CommandTimeoutSeconds,           
            KeepAlive = 30,                         
            ConnectionIdleLifetime = 0,                             
            Pooling = false,                                        
            // Error handling
            IncludeErrorDetail = true,                              // Include detailed error messages
            // SSL settings
            SslMode = ToSslMode(connInfo.Ssl.Mode),
            RootCertificate = connInfo.Ssl.CaCertificateFile,
            SslCertificate = connInfo.Ssl.CertificateFile,
            SslKey = connInfo.Ssl.KeyFile,
            SslPassword = connInfo.Ssl.KeyPassword
        };

        // With SSH, the real host and port are replaced by the local end of the forwarded tunnel
        // on loopback, while the SSL settings still apply through the tunnel.
        if (ConnectionInfo.UseSsh)
        {
            pgInfo.Host = "127.0.0.1";
            pgInfo.Port = ConnectionInfo.SshLocalForwardingPort;
        }

        return pgInfo.ConnectionString;
    }

    public override IDataReader DataReader(string sql)
    {
        NpgsqlCommand? generateData = new(sql, NativeConnection)
        {
            CommandTimeout = CommandTimeoutSeconds
        };
        
        // The caller owns the returned reader and must close it before running another command on
        // this connection, since Npgsql allows only one open reader per connection.
        var dr = generateData.ExecuteReader(CommandBehavior.Default);
        return dr;
    }

    public static ConnInfo FromConnString(string connString)
    {
        // Parse the connection string using NpgsqlConnectionStringBuilder
        var builder = new NpgsqlConnectionStringBuilder(connString);

        // Only host, port, username, password and database are carried over, and a missing host
        // falls back to loopback.
        ConnInfo connInfo = new(Meta.EngineType.Postgres)
        {
            Server = builder.Host ?? "127.0.0.1",
            Port = builder.Port,
            Username = builder.Username,
            Password = builder.Password,
            Database = builder.Database,
        };
        connInfo.FillDbConnInfos();
        return connInfo;
    }

    /// <summary>
    /// Maps each mode one-to-one; any other value throws.
    /// </summary>
    internal static SslMode ToSslMode(Meta.Databases.Postgres.PostgresSslMode mode) => mode switch
    {
        Meta.Databases.Postgres.PostgresSslMode.Disable => SslMode.Disable,
        Meta.Databases.Postgres.PostgresSslMode.Allow => SslMode.Allow,
        Meta.Databases.Postgres.PostgresSslMode.Prefer => SslMode.Prefer,
        Meta.Databases.Postgres.PostgresSslMode.Require => SslMode.Require,
        Meta.Databases.Postgres.PostgresSslMode.VerifyCA => SslMode.VerifyCA,
        Meta.Databases.Postgres.PostgresSslMode.VerifyFull => SslMode.VerifyFull,
        _ => throw new SwitchExpressionException(mode)
    };
}
