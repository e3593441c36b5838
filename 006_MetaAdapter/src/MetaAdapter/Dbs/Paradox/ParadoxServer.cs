/*
 * The server ParadoxDatabase makes from the connection settings: the Paradox engine and
 * one ParadoxConn, made when first asked for.
 */
using Meta;
using Meta.Engines;

namespace MetaAdapter.Dbs.Paradox;

public class ParadoxServer : Server
{
    public ParadoxServer(ConnInfo info) : base(new ParadoxEngine()) => _connectionLazy = new Lazy<Conn>(() => new ParadoxConn(info));

    public override Conn Connection => _connectionLazy.Value;
}
