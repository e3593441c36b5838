/*
 * Gives the Teradata server a connection that is created lazily on first use.
 */
using Meta;
using Meta.Interfaces;

namespace MetaAdapter.Dbs.Teradata;

public class TeradataServer : Server
{
    public override Conn Connection => _connectionLazy.Value;
}
