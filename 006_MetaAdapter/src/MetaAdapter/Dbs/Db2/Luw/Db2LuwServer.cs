/*
 * Ties a DB2 LUW server to a Db2Conn that is created lazily from the same connection info.
 */
using Meta;
namespace MetaAdapter.Dbs.Db2.Luw;

public sealed class Db2LuwServer : Db2Server
{
	public Db2LuwServer(ConnInfo info) : base(info, EngineType.DB2Luw)
	{
		_connectionLazy = new Lazy<Conn>(() => new Db2Conn(info));
	}
}
