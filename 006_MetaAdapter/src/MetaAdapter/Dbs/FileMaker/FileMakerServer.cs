/*
 * ODBC server for FileMaker that has its own engine and builds a FileMakerConn eagerly in its
 * constructor.
 */
using MetaAdapter.Dbs.Odbc;
using Meta;
using Meta.Engines;

namespace MetaAdapter.Dbs.FileMaker;

public class FileMakerServer : OdbcServer
{
	public FileMakerServer(ConnInfo info) : base(info, new FileMakerEngine()) => 
		Connection = new FileMakerConn(info);
}
