/*
 * Ties a DB2 z/OS server to a Db2Conn that is created lazily from its connection info.
 */
using Meta;
namespace MetaAdapter.Dbs.Db2.zOs;

public sealed class Db2zOsServer : Db2Server
{
	public Db2zOsServer(ConnInfo info) : base(info, EngineType.DB2zOS)
	{
		_connectionLazy = new Lazy<Conn>(() => new Db2Conn(info));
	}
}
