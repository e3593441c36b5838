/*
 * Renders one column's line of a CREATE TABLE statement for Analytics Platform System. The line
 * starts with a tab-indented expanded name, followed by either a computed expression or the data
 * type with its nullability. An optional identity clause follows, and each constraint goes on its
 * own line.
 */
using System.Text;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.SqlServer;
using Util.Extensions;

namespace MetaAdapter.Dbs.SqlServerAps;

/// <summary>
/// Represents a column in MSSQL Analytics Platform System
/// </summary>
public class ApsColumn : TableColumn
{
	/// <summary>
	/// Constructor.
	/// </summary>
	public ApsColumn(string colName, IEngine engine)
		: base(colName, engine)
	{
	}

	/// <summary>
	/// Returns a string that creates this column
	/// </summary>
	public override string Ddl(IDatabase db, bool transformDefault)
	{
		var sb = new StringBuilder();
		sb.Append('\t');
		sb.Append(db.Expanded(Name));
		sb.Append(' ');
		if (IsComputed)
		{
			sb.Append($"AS {ComputeExpression}");
			if (IsPersisted)
				sb.Append(" PERSISTED");
		}
		else
		{
			sb.Append(DataType);
			// Identity columns are always written NOT NULL, whatever NotNull says.
			if (Incrementing)
			{
				sb.Append(" NOT NULL");
			}
			else
			{
				sb.Append(NotNull ? " NOT NULL" : " NULL");
			}
		}

		if (Incrementing)
		{
			// A seed of 0 gives a bare IDENTITY; seed 100 with increment 5 gives IDENTITY(100, 5).
			sb.Append(IncrementingSeed == 0
				? " IDENTITY"
				: $" IDENTITY({IncrementingSeed}, {IncrementingIncrement})");
		}

		foreach (var cons in Constraints)
		{
			// Each constraint starts on a new tab-indented line under the column.
			sb.Append("\r\n\t" + cons.Ddl(db, false));
		}

		return sb.ToString();
	}
}
