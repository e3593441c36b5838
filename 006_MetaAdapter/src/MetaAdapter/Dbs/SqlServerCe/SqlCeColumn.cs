using Meta.Interfaces;

namespace MetaAdapter.Dbs.SqlServerCe;

/// <summary>
/// Represents a column in Sql Server Ce
/// </summary>
public class SqlCeColumn : SqlServer.SqlColumn
{
	/// <summary>
	/// Constructor.
	/// </summary>
	/// <param name="colName">Column name</param>
	/// <param name="engine">A ParsingEngine instance</param>
	public SqlCeColumn(string colName, IEngine engine)
		: base(colName, engine)
	{
	}
}
