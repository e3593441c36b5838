/*
 * The MySQL server that MySqlDatabase and MariaDbServer stand on: it pairs the engine
 * with one MySqlConn built from the connection settings.
 */
using Meta;
using Meta.Engines;
using Meta.Interfaces;

namespace MetaAdapter.Dbs.MySql;

public class MySqlServer : Server
{
    public MySqlServer(ConnInfo info) : this(info, new MySqlEngine())
    {
    }

    public MySqlServer(ConnInfo info, IEngine engine) : base(engine) => Connection = new MySqlConn(info);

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
