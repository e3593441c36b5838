/*
 * Emits the column fragment of a CREATE TABLE statement. In order, it writes the quoted name and
 * type, then an optional character set, the array suffix, NOT NULL and the default clause, all
 * after a leading space.
 */
using System;
using System.Text;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.CockroachDb;

public class CockroachColumn : TableColumn
{
    private int _ordinal;

    public CockroachColumn(string colName, IEngine engine) : base(colName, engine) { }

    public int Ordinal
    {
        get => _ordinal;
        set => _ordinal = value;
    }

    public override string Ddl(IDatabase db, bool transformDefault = false)
    {
        var sb = new StringBuilder();
        var typeDef = Incrementing ? "SERIAL" : DataType.ToString();

        // An ARRAY column's type always becomes its element type plus [], even when the column is
        // incrementing; for example, INT8 elements give INT8[].
        typeDef = DataType.ColumnType switch
        {
            Meta.ColumnType.ARRAY => $"{DataType.ArrayElementType}[]"
            ,_ => typeDef
        };

        sb.Append($" {db.Expanded(Name)} {typeDef}");

        if (DataType.Charset is not null)
        {
            sb.Append($" CHARACTER SET {DataType.Charset.ToUpperInvariant()}");
        }

        sb.Append(arrayStr);

        if (NotNull) { sb.Append($" NOT NULL"); }
        if (HasDefault(Engine, DataType.ColumnType)) { sb.Append(this.DefaultClause(db, transformDefault)); }

        return sb.ToString();
    }
}
