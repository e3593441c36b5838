/*
 * Firebird server whose connection can be replaced by assignment. Until then, or after null is
 * assigned, the lazily created connection is used.
 */
using MetaAdapter.Dbs.InterBase;
using Meta;

namespace MetaAdapter.Dbs.Firebird;

public class FirebirdServer : Server
{
	Conn _connection = null;
	public override Conn Connection
	{
		get => _connection ?? _connectionLazy.Value;
		set => _connection = value;
	}
}
