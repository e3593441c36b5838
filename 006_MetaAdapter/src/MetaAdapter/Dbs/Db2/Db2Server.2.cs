/*
 * Names a Db2 server by its login user and host, and builds its engine from the given engine type.
 */
using Meta;
using Meta.Engines;
using Meta.Extensions;
using Util.Extensions;

namespace MetaAdapter.Dbs.Db2
{
    public abstract class Db2Server : Server
    {
        protected Db2Server(ConnInfo info, EngineType engineType) : base(new Db2Engine(engineType))
        {
            // With SSH, the SSH host is used. Otherwise a blank server gives "localhost", so the
            // name reads like "user@localhost".
            var server = info.UseSsh ? info.SshServer : info.Server.IsNullOrWhiteSpace() ? @"localhost" : info.Server;
            Name = info.Username + '@' + server;
        }

        public override Conn Connection => _connectionLazy.Value;
    }
}
