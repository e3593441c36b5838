/*
 * The ODBC server that OdbcDatabase and the ODBC-based engines (Netezza, FileMaker,
 * VerticaOdbc, ...) stand on: it pairs the engine with one OdbcConn built from the settings.
 */
using Meta;
using Meta.Engines;
using Meta.Interfaces;

namespace MetaAdapter.Dbs.Odbc;

public class OdbcServer : Server
{
    public OdbcServer(ConnInfo info) : this(info, new OdbcEngine())
    {
    }

    public OdbcServer(ConnInfo info, IEngine engine) : base(engine) => Connection = new OdbcConn(info);

    public override string Name => Connection.ConnectionInfo?.OdbcDsn ?? "ODBC";
}
