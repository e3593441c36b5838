/*
 * Creates the Vertica server with its engine and connection, forms a user@host display name, and
 * builds native-client connection strings from connection info.
 */
using Meta;
using Meta.Engines;
using Meta.Interfaces;
using Vertica.Data.VerticaClient;

namespace MetaAdapter.Dbs.Vertica;

public class VerticaServer : Server
{
    public VerticaServer(ConnInfo info) : base(new VerticaEngine())
    {
        Connection = new VerticaConn(info);
    }

    /// <summary>
    /// The SSH host replaces the server name when SSH is used, and an empty server shows as
    /// localhost.
    /// </summary>
    public override string Name
    {
        get
        {
            var info = Connection.ConnectionInfo;
            var dbserver
                = string.IsNullOrEmpty(info.Server) ? @"localhost" : info.Server;
            if (info.UseSsh)
            {
                dbserver = info.SshServer;
            }

            return info.Username + @"@" + dbserver;
        }
    }

    /// <summary>
    /// Copies host, port, database, user and password straight from the info, and turns SSL on
    /// exactly when the info is marked encrypted.
    /// </summary>
    public static string GetConnectionString(ConnInfo info)
    {
        var b = new VerticaConnectionStringBuilder
        {
            Host = info.Server,
            Port = info.Port,
            Database = info.Database,
            User = info.Username,
            Password = info.Password,
            SSL = info.Encrypted
        };

        return b.ConnectionString;
    }
}
