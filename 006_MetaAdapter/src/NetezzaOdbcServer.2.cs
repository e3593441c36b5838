/*
 * Sealed ODBC server adapter that pairs the connection details with a new NetezzaEngine.
 */
using Meta;
using Meta.Engines;
using MetaAdapter.Dbs.Odbc;

internal sealed class NetezzaOdbcServer(ConnInfo connInfo) : OdbcServer(connInfo, new NetezzaEngine());
