/*
 * Excel server that returns the base's lazily created connection on first access and is named
 * after its Database value.
 */
namespace MetaAdapter.Dbs.Excel;

public class ExcelServer : Server
{
	// Deferred loading of connection.
	public override Conn Connection
    {
		get => _connectionLazy.Value;
	}
	
	public override string Name => Connection.ConnectionInfo.Database;
}
