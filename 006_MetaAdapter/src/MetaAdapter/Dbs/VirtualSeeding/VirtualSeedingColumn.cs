/*
 * Writes a column definition for a generated test-data target. It joins the expanded name, the
 * type, an optional charset, arrayStr, an optional default and not-null, in that order. Ordinal is
 * a plain stored value.
 */
using System;
using System.Text;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util;

namespace MetaAdapter.Dbs.VirtualSeeding;

public class VirtualSeedingColumn : TableColumn
{
    private int ordinal;

    public VirtualSeedingColumn(string colName, IEngine engine) :
        base(colName, engine) { }

    public int Ordinal
    {
        get => ordinal;
        set => ordinal = value;
    }

    public override string Ddl(IDatabase db, bool transformDefault)
    {
        var result = new StringBuilder();
        // ARRAY columns write their element type with a resolved suffix instead of
        // DataType.ToString().
        string typeName = DataType.ColumnType != ColumnType.ARRAY ? DataType.ToString() : $"{DataType.ArrayElementType}{StringResolver.GetString(1332344507)}";
        result.Append($"{StringResolver.GetString(1332330378)}{db.Expanded(Name)}{StringResolver.GetString(1332331628)}{typeName}");
        // The charset is upper-cased with invariant culture, so output does not vary with locale.
        if (DataType.Charset != null)
            result.Append($"{StringResolver.GetString(1332246087)}{DataType.Charset.ToUpperInvariant()}");

        result.Append(arrayStr);
        // A default clause is added only when HasDefault allows one for this engine and type;
        // transformDefault is passed through unchanged.
        if (HasDefault(Engine, DataType.ColumnType))
            result.Append(DefaultClause(db, transformDefault));

        if (NotNull)
            result.Append(StringResolver.GetString(1332257752));
        return result.ToString();
    }
}
