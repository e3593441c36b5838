/*
 * Creates the SQLite server with its engine and connection, builds connection strings for a
 * database file, and forms a display name from the user and host.
 */
using System.Data.Common;
using Meta;
using Meta.Engines;
using Meta.Interfaces;
using Microsoft.Data.Sqlite;

namespace MetaAdapter.Dbs.Sqlite;

public class SqliteServer : Server
{
    public SqliteServer(ConnInfo info) : base(new SqliteEngine())
    {
        Connection = new SqliteConn(info);
    }

    public static string GetConnectionString(string database)
    {
        // Foreign-key enforcement is turned off for connections opened with this string.
        var b = new SqliteConnectionStringBuilder
        {
            DataSource = database,
            ForeignKeys = false
        };

        return b.ConnectionString;
    }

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
}
