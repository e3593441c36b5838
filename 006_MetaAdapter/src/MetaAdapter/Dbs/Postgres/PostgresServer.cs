/*
 * The PostgreSQL server that PostgresDatabase and GreenplumServer stand on: it pairs
 * the engine with one PostgresConn built from the connection settings.
 */
using Meta;
using Meta.Databases.Postgres;
using Meta.Interfaces;

namespace MetaAdapter.Dbs.Postgres;

public class PostgresServer : Server
{
    public PostgresServer(ConnInfo info) : this(info, new PostgresEngine())
    {
    }

    public PostgresServer(ConnInfo info, IEngine engine) : base(engine) => Connection = new PostgresConn(info);

    public override string Name
    {
        get
        {
            var info = Connection.ConnectionInfo;
            var server = string.IsNullOrEmpty(info?.Server) ? "localhost" : info.Server;
            return $"{info?.Username} @ {server}";
        }
    }
}
