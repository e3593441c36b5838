/*
 * Greenplum database built on the PostgreSQL implementation. Creator registers the database
 * factory and a PostgresColumn column factory for EngineType.Greenplum. GetDatabase returns
 * Greenplum instances for other connection info.
 */
using MetaAdapter.Dbs.Postgres;
using Meta;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.Greenplum;

/// <summary>
/// GreenplumDatabase is based on the PostgreSQL driver.
/// </summary>
public class GreenplumDatabase : PostgresDatabase
{
	public static void Creator()
	{
		IDatabase.creators[EngineType.Greenplum] = info => 
			new GreenplumDatabase(info);
			
		TableColumn.Creator[EngineType.Greenplum] = 
			(engine, colName) => new PostgresColumn(colName, engine);
	}

	public GreenplumDatabase(ConnInfo info) : base(info, new GreenplumServer(info))
	{
	}

	public override IDatabaseList GetDatabase(ConnInfo connInfo) => new GreenplumDatabase(connInfo);

	/// <summary>
	/// Keeps every base internal schema and appends one more resolved fragment to the list.
	/// </summary>
	protected override string InternalSchemas => base.InternalSchemas + 
		StringResolver.GetString(1332229043);
}
