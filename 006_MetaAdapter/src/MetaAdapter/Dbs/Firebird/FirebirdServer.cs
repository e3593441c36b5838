/*
 * Firebird server whose connection can be replaced by assignment. Until then, or after null is
 * assigned, the lazily created connection is used.
 */
using MetaAdapter.Dbs.InterBase;
using Meta;

using Meta.Engines;
namespace MetaAdapter.Dbs.Firebird;

public class FirebirdServer : Server
{
	// The constructor FirebirdDatabase calls; the connection is made when first asked for.
	public FirebirdServer(ConnInfo info) : base(new FirebirdEngine()) => _connectionLazy = new Lazy<Conn>(() => new FirebirdConn(info));

	Conn _connection = null;
	public override Conn Connection
	{
		get => _connection ?? _connectionLazy.Value;
		set => _connection = value;
	}
}
