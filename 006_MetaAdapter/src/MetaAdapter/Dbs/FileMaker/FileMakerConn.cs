/*
 * ODBC connection for FileMaker that adds nothing beyond its OdbcConn base.
 */
using MetaAdapter.Dbs.Odbc;
using Meta;

namespace MetaAdapter.Dbs.FileMaker;

public class FileMakerConn : OdbcConn
{
	public FileMakerConn(ConnInfo info) : base(info) { }
}
