/*
 * A MySQL column, written in DDL as name, type (an ENUM or SET with its values),
 * collation, NOT NULL, AUTO_INCREMENT and default, in that order.
 */
using System.Text;
using Meta;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.MySql;

public class MySqlColumn : TableColumn
{
    public MySqlColumn(string colName, IEngine engine) : base(colName, engine)
    {
    }

    public override string Ddl(IDatabase db, bool transformDefault = false)
    {
        var typeStr = DataType.ColumnType is ColumnType.ENUM or ColumnType.SET_mysql && DataType.Values.Length > 0
            ? $"{(DataType.ColumnType == ColumnType.ENUM ? "enum" : "set")}({string.Join(",", DataType.Values.Select(v => "'" + Engine.Escape(v) + "'"))})"
            : DataType.ToString();

        var result = new StringBuilder($"{db.Expanded(Name)} {typeStr}");
        if (!string.IsNullOrEmpty(Collation)) result.Append($" COLLATE {Collation}");
        if (NotNull) result.Append(" NOT NULL");
        if (Incrementing) result.Append(" AUTO_INCREMENT");
        if (HasDefault(Engine, DataType.ColumnType)) result.Append(DefaultClause(db, transformDefault));
        return result.ToString();
    }
}
