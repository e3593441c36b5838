/*
 * MariaDB database built on the MySQL implementation with its own server. Creator registers the
 * database factory and a MySqlColumn column factory for EngineType.MariaDB. GetDatabase returns
 * MariaDB instances.
 */
using MetaAdapter.Dbs.MySql;
using Meta;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.MariaDb;

/// <summary>
/// MariaDbDatabase is based on MySQL driver.
/// </summary>
public class MariaDbDatabase : MySqlDatabase
{
	public MariaDbDatabase(ConnInfo info) : base(info, new MariaDbServer(info))
	{
	}

	public static void Creator()
	{
		IDatabase.creators[EngineType.MariaDB] = info => 
			new MariaDbDatabase(info);
			
		TableColumn.Creator[EngineType.MariaDB] = 
			(engine, colName) => new MySqlColumn(colName, engine);
	}

	public override IDatabaseList GetDatabase(ConnInfo connInfo) => new MariaDbDatabase(connInfo);
}
