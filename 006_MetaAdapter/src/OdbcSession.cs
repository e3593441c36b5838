/*
 * Sealed ODBC connection type that passes its connection details unchanged to OdbcConn.
 */
using Meta;
using MetaAdapter.Dbs.Odbc;

internal sealed class OdbcSession(ConnInfo connInfo) : OdbcConn(connInfo);
