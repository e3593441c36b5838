/*
 * The server of a LocalDB instance: a SQL Server server over the same SqlConn, with the LocalDB engine.
 */
using Meta;
using Meta.Engines;

namespace MetaAdapter.Dbs.LocalDb;

public class LocalDbServer : SqlServer.SqlServer
{
	public LocalDbServer(ConnInfo info) : base(info, new LocalDbEngine())
	{
	}
}
