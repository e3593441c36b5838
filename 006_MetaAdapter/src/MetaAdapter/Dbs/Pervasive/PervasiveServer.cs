/*
 * The server PervasiveDatabase makes from the connection settings: the Pervasive engine and
 * one PervasiveConn, made when first asked for.
 */
using Meta;
using Meta.Engines;

namespace MetaAdapter.Dbs.Pervasive;

public class PervasiveServer : Server
{
    public PervasiveServer(ConnInfo info) : base(new PervasiveEngine()) => _connectionLazy = new Lazy<Conn>(() => new PervasiveConn(info));

    public override Conn Connection => _connectionLazy.Value;
}
