/*
 * Gives the Teradata server a connection that is created lazily on first use.
 */
using Meta;
using Meta.Interfaces;

using Meta.Engines;
namespace MetaAdapter.Dbs.Teradata;

public class TeradataServer : Server
{
    // The constructor TeradataDatabase calls; the connection is made when first asked for.
    public TeradataServer(ConnInfo info) : base(new TeradataEngine()) => _connectionLazy = new Lazy<Conn>(() => new TeradataConn(info));

    public override Conn Connection => _connectionLazy.Value;
}
