/*
 * MySQL server variant that only swaps in the MariaDB engine.
 */
using MetaAdapter.Dbs.MySql;
using Meta;
using Meta.Engines;

namespace MetaAdapter.Dbs.MariaDb;

public class MariaDbServer : MySqlServer
{
	public MariaDbServer(ConnInfo info) : base(info, new MariaDbEngine())
	{
	}
}
