/*
 * PostgreSQL server variant that only swaps in the Greenplum engine.
 */
using MetaAdapter.Dbs.Postgres;
using Meta;
using Meta.Engines;

namespace MetaAdapter.Dbs.Greenplum;

public class GreenplumServer : PostgresServer
{
	public GreenplumServer(ConnInfo info) : base(info, new GreenplumEngine())
	{
	}
}
