/*
 * Sealed internal ODBC connection that passes its connection info unchanged to the base.
 */
using MetaAdapter.Dbs.Odbc;
using Meta;

internal sealed class DefaultOdbcConnection : OdbcConn
{
    public DefaultOdbcConnection(ConnInfo connectionInfo)
        : base(connectionInfo)
    {
    }
}
