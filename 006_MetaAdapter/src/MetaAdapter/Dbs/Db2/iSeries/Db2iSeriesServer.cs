/*
 * Windows-only DB2 iSeries server whose connection is a Db2iSeriesConn, created lazily on first
 * use from the same connection info.
 */
using System.Runtime.Versioning;
using Meta;

namespace MetaAdapter.Dbs.Db2.iSeries;

[SupportedOSPlatform("Windows")]
public sealed class Db2iSeriesServer : Db2Server
{
	public Db2iSeriesServer(ConnInfo info) : base(info, EngineType.DB2iSeries)
	{
		_connectionLazy = new Lazy<Conn>(() => new Db2iSeriesConn(info));
	}
}
