/*
 * Excel server that returns the base's lazily created connection on first access and is named
 * after its Database value.
 */
using Meta;
using Meta.Engines;
namespace MetaAdapter.Dbs.Excel;

public class ExcelServer : Server
{
	// The constructor ExcelDatabase calls; the connection is made when first asked for.
	public ExcelServer(ConnInfo info) : base(new ExcelEngine()) => _connectionLazy = new Lazy<Conn>(() => new ExcelConn(info));

	// Deferred loading of connection.
	public override Conn Connection
    {
		get => _connectionLazy.Value;
	}
	
	public override string Name => Connection.ConnectionInfo.Database;
}
