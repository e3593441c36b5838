/*
 * Maps a column's ColumnType to the SIARD type name written into the table schema, covering
 * numbers, dates and times, booleans, and character and binary large objects.
 */
using Meta;
using Meta.Model;

namespace MetaAdapter.Dbs.Siard;

public static class SiardColumnXml
{
    public const string BLOB_TYPE = "blobType";
    public static string AsSiardXmlDataType(this TableColumn col)
    {
        // For example, I8 gives integer and NVARCHAR gives character varying; any type not listed
        // also falls back to character varying.
        return col.DataType.ColumnType switch
        {
            ColumnType.I2 or ColumnType.I4 or ColumnType.I8 => "integer",
            ColumnType.FLOAT or ColumnType.DOUBLE => "float",
            ColumnType.DECIMAL => "decimal",
            ColumnType.DATE => "date",
            ColumnType.DATETIME or
                ColumnType.TIMESTAMP_WITH_TZ => "timestamp",
            ColumnType.TIME => "time",
            ColumnType.TIMESPAN => "interval",
            ColumnType.CHAR or
            ColumnType.VARCHAR or
            ColumnType.NCHAR or
            ColumnType.NVARCHAR => "character varying",
            ColumnType.TEXT or
            ColumnType.NTEXT or ColumnType.XML => "character large object",
            ColumnType.BIT or ColumnType.BOOLEAN => "boolean",
            ColumnType.BINARY or
                ColumnType.VARBINARY or
                ColumnType.BLOB => "binary large object",
            _ => "character varying"
        };
    }
}
