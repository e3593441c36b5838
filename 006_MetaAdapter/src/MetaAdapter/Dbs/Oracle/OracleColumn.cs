/*
 * Writes the Oracle DDL line for one column: a tab, the expanded name, the type, optional identity
 * and default clauses, then a nullability suffix.
 */
using System.Text;using Meta;

using Meta.Interfaces;
using Meta.Model;
namespace MetaAdapter.Dbs.Oracle;

public class OracleColumn(string colName, IEngine engine) : TableColumn(colName, engine)
{
	public override string Ddl(IDatabase db, bool transformDefault)
	{
		StringBuilder sql = new StringBuilder();
		sql.Append('\t').Append(db.Expanded(Name)).Append(' ');
		// A DECIMAL with precision 76 gets fixed type text. A CHAR type with a length is rewritten
		// around that length only on servers at or above a resolved version. Every other type
		// prints as-is.
		if (DataType is { ColumnType: ColumnType.DECIMAL, Precision: 76 })
			sql.Append(StringResolver.GetString(1332320361));
		else if (DataType is { Precision: > 0, ColumnType: ColumnType.CHAR or ColumnType.CHARACTER } && db.VersionAtLeast(StringResolver.GetString(1332467294)))
			sql.Append($"{DataType.TypeName}{StringResolver.GetString(1332332328)}{DataType.Precision}{StringResolver.GetString(1332467282)}");
		else
			sql.Append(DataType);
		// The incrementing clause is written only for major version 12 or later.
		if (Incrementing && db.MajorVersion >= 12) sql.Append(StringResolver.GetString(1332247640));
		if (HasDefault(Engine, DataType.ColumnType)) sql.Append(DefaultClause(db, transformDefault));
		sql.Append(NotNull ? StringResolver.GetString(1332257752) : StringResolver.GetString(1332257732));
		return sql.ToString();
	}
}
