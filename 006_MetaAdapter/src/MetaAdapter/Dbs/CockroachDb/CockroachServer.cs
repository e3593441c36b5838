/*
 * CockroachDB server wrapper whose display name combines user and host.
 */
using Meta;
using Meta.Engines;

namespace MetaAdapter.Dbs.CockroachDb
{
    public class CockroachServer : Server
    {
        public CockroachServer(ConnInfo info) : base(new CockroachEngine()) => Connection = new CockroachConn(info);

        public override string Name
        {
            get
            {
                ConnInfo info = Connection.ConnectionInfo;
                // A null or empty Server shows as localhost. Example: user "app" with no server
                // gives "app @ localhost".
                var server = string.IsNullOrEmpty(info?.Server) ? "localhost" : info.Server;
                return $"{info?.Username} @ {server}";
            }
        }
    }
}
