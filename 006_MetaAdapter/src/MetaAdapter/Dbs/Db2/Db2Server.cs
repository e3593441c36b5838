/*
 * Builds a Db2 server on an engine for the given engine type and names it from the user name, a
 * resolved separator and the host.
 */
using Meta;
using Meta.Engines;
using MetaAdapter.Dbs;
using MetaAdapter.Dbs.Db2;

namespace MetaAdapter.Dbs.Db2
{
	/// <summary>
	/// Abstract base for IBM Db2 servers.
	/// </summary>
	public abstract class Db2Server : Meta.Server
	{
		protected Db2Server(ConnInfo info, EngineType engineType)
			: base(new Db2Engine(engineType))
		{
			// With SSH the SSH server name is the host; otherwise a blank Info.Server falls back
			// to a resolved default host.
			var server = info.UseSsh ? info.SshServer : (info.Server.IsNullOrWhiteSpace() ? StringResolver.GetString(1332333694) : info.Server);
			Name = info.Username + StringResolver.GetString(1332330438) + server;
		}

		public override Conn Connection => _connectionLazy.Value;
	}
}
