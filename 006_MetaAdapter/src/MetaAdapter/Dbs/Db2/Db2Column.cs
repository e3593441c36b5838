/*
 * Base for Db2 column types that renders one column's line of a CREATE TABLE script.
 */
using System.Text;
using Meta.Interfaces;
using Meta.Model;
using Meta;

namespace MetaAdapter.Dbs.Db2;

public abstract class Db2Column : TableColumn
{
	protected Db2Column(string colName, IEngine engine) : base(colName, engine)
	{
	}

	/// <summary>
	/// Incrementing columns are forced to NOT NULL and never get a default; the identity clause
	/// appears only for a non-zero seed, so seed 100 and increment 1 give (START WITH 100,
	/// INCREMENT BY 1); each constraint goes on its own line, indented by two tabs.
	/// </summary>
	public override string Ddl(IDatabase db, bool transformDefault = false)
	{
		var sb = new StringBuilder();

		sb.Append('\t');
		sb.Append(db.Expanded(Name));
		sb.Append(' ');
		sb.Append(DataType);
		if (Incrementing)
		{
			sb.Append(" NOT NULL");
		}
		else
		{
			sb.Append(NotNull ? " NOT NULL" : " NULL");
			if (HasDefault(Engine, DataType.ColumnType))
				sb.Append(DefaultClause(db, transformDefault));
		}

		if (Incrementing)
			sb.Append(IncrementingSeed == 0 ? "" : $" (START WITH {IncrementingSeed}, INCREMENT BY {IncrementingIncrement})");
		foreach (var c in Constraints)
			sb.Append("\n\t\t" + c.Ddl(db));
		return sb.ToString();
	}
}
