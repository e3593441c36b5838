/*
 * The server NexusDbDatabase makes from the connection settings: the NexusDb engine and
 * one NexusDbConn, made when first asked for.
 */
using Meta;
using Meta.Engines;

namespace MetaAdapter.Dbs.NexusDb;

public class NexusDbServer : Server
{
    public NexusDbServer(ConnInfo info) : base(new NexusDbEngine()) => _connectionLazy = new Lazy<Conn>(() => new NexusDbConn(info));

    public override Conn Connection => _connectionLazy.Value;
}
