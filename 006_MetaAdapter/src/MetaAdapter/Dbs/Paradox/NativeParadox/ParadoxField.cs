/*
 * Describes one column of a Paradox table: its name, type code, internal offset and length, and
 * BCD mantissa. It also maps the Paradox type to the engine-neutral ColumnDataType.
 */
using Meta;

namespace MetaAdapter.Dbs.Paradox.NativeParadox;

public class ParadoxField
{
    public string Name = null!;
    public ParadoxColumnType Type;

    public int InternalOffset { get; set; }
    public int InternalLength { get; set; }

    public int BcdMantissa { get; set; }

    /// <summary>
    /// Each Paradox type maps to a ColumnDataType tagged with the Paradox engine, and only Alpha
    /// carries a size; for example, InternalLength 20 gives VARCHAR with precision 20. Memo types
    /// become TEXT, while Blob, Ole, Graphic and Bytes become BLOB. AutoInc becomes a plain I4 and
    /// Bcd becomes DOUBLE, so BcdMantissa never reaches the result. A type code not listed makes
    /// the switch throw SwitchExpressionException.
    /// </summary>
    internal ColumnDataType ToColumnDataType() => Type switch
    {
        ParadoxColumnType.Alpha => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.VARCHAR,
            Precision = InternalLength
        },
        ParadoxColumnType.Date => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.DATE
        },
        ParadoxColumnType.Short => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.I2
        },
        ParadoxColumnType.Long => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.I4
        },
        ParadoxColumnType.Currency => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.MONEY_FRAC2
        },
        ParadoxColumnType.Number => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.DOUBLE
        },
        ParadoxColumnType.Logical => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.BOOLEAN
        },
        ParadoxColumnType.MemoBlob => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.TEXT
        },
        ParadoxColumnType.Blob => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.BLOB
        },
        ParadoxColumnType.Ole => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.BLOB
        },
        ParadoxColumnType.Graphic => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.BLOB
        },
        ParadoxColumnType.FmtMemoBlob => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.TEXT
        },
        ParadoxColumnType.Bytes => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.BLOB
        },
        ParadoxColumnType.Time => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.TIME
        },
        ParadoxColumnType.Timestamp => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.TIMESTAMP
        },
        ParadoxColumnType.AutoInc => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.I4
        },
        ParadoxColumnType.Bcd => new ColumnDataType(EngineType.Paradox)
        {
            ColumnType = ColumnType.DOUBLE
        }
    };
}
