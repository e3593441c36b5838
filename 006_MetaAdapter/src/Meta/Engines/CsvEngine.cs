/*
 * The engine of CSV files, which CsvReader types its columns with and CsvWriter
 * renders values with. A CSV field holds plain text: SqlValue gives a value's invariant text (null
 * for a null value, which the writer leaves empty), with dates in ISO form and bytes in hex. As a
 * target, numbers and booleans keep their type and everything else becomes text (NTEXT), which the
 * writer quotes as its quoting option says.
 */
using System.Globalization;
using Meta.Extensions;

namespace Meta.Engines;

public class CsvEngine : BaseEngine
{
    public override EngineType Type => EngineType.CSV;

    public override char OpeningDelimiter => '"';

    public override char ClosingDelimiter => '"';

    public override bool SupportsSchemas => false;

    public override int MaxIdentifierLength => int.MaxValue;

    public override bool IsStreamable => true;

    public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
    {
        var c = new ColumnDataType(Type).Use(dataType);
        if (!c.ColumnType.IsNumber() && c.ColumnType is not (ColumnType.BOOLEAN or ColumnType.BIT))
            c.ColumnType = ColumnType.NTEXT;
        c.ClearSizes();
        return c;
    }

    public override string? SqlValue(SimpleDataType dataType, bool notNull, object? value) => value switch
    {
        null or DBNull => null,
        DateTime d => d.ToString(d.TimeOfDay == TimeSpan.Zero && dataType.Type == ColumnType.DATE ? "yyyy-MM-dd" : "yyyy-MM-dd HH:mm:ss.FFFFFFF", CultureInfo.InvariantCulture),
        DateTimeOffset o => o.ToString("yyyy-MM-dd HH:mm:ss.FFFFFFFzzz", CultureInfo.InvariantCulture),
        byte[] b => Convert.ToHexString(b),
        bool x => x ? "true" : "false",
        IFormattable f => f.ToString(null, CultureInfo.InvariantCulture),
        _ => value.ToString()
    };
}
