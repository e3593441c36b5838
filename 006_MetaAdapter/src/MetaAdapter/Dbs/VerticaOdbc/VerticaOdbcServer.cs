/*
 * Sets up a Vertica server reached over ODBC, pairing the Vertica ODBC engine with the default
 * ODBC connection.
 */
using Meta;
using Meta.Engines;
using MetaAdapter.Dbs.Odbc;

namespace MetaAdapter.Dbs.VerticaOdbc;

public class VerticaOdbcServer : OdbcServer
{
    public VerticaOdbcServer(ConnInfo info) : base(info, new VerticaOdbcEngine())
    {
        Connection = new DefaultOdbcConnection(info);
    }
}
