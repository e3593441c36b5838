/*
 * The server NuoDbDatabase makes from the connection settings: the NuoDB engine and
 * one NuoDbConn, made when first asked for; it also builds the client's connection string.
 */
using System.Data.Common;
using Meta;
using Meta.Engines;

namespace MetaAdapter.Dbs.NuoDb;

public class NuoDbServer : Server
{
    public NuoDbServer(ConnInfo info) : base(new NuoDbEngine()) => _connectionLazy = new Lazy<Conn>(() => new NuoDbConn(info));

    public override Conn Connection => _connectionLazy.Value;

    /// <summary>The broker is addressed as host:port; a port of 0 leaves the client's default.</summary>
    public static string GetConnectionString(string server, int port, string database, string username, string password) =>
        new DbConnectionStringBuilder
        {
            ["Server"] = port > 0 ? $"{server}:{port}" : server,
            ["Database"] = database,
            ["User"] = username,
            ["Password"] = password
        }.ConnectionString;
}
