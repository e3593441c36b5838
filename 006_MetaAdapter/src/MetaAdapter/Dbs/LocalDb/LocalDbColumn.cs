/*
 * A column of a LocalDB table: a SQL Server column, which LocalDbTable and the engine's column factory create.
 */
using Meta.Interfaces;
using MetaAdapter.Dbs.SqlServer;

namespace MetaAdapter.Dbs.LocalDb;

public class LocalDbColumn : SqlColumn
{
	public LocalDbColumn(string colName, IEngine engine) : base(colName, engine)
	{
	}
}
