/*
 * Builds an ODBC server that pairs the given connection info with a new NetezzaEngine instance.
 */
using MetaAdapter.Dbs.Odbc;
using Meta;
using Meta.Engines;

internal sealed class NetezzaOdbcServer : OdbcServer
{
    public NetezzaOdbcServer(ConnInfo connectionInfo)
        : base(connectionInfo, new NetezzaEngine())
    {
    }
}
