/*
 * Sorts a table column into the kind of value generator it needs, and declares what every concrete
 * generator must provide: a bound column, a name, and a value on each call. The sorting is static
 * and depends only on the column's ColumnType, so callers can use it before any generator instance
 * exists.
 */
namespace Meta;

using System;
using Meta.Model;

public abstract class DataGenerator {
    

    // あるColumn型に対して適当なGeneratorを作る
    public static GenerationType DataTypeCandidates(TableColumn col) {
        // TIMESTAMP_BIN maps to ServerGen rather than IntGen. GUID, XML, ENUM, the interval types
        // and similar types map to None, so no generator is offered for them. BIT counts as
        // IntGen, which matches the 0 or 1 integer that DataGen.GetRandomValue returns for it.
        // YEAR is grouped under DateTimeGen even though GetRandomValue returns a plain int for it.
        return col.DataType.ColumnType switch {
            ColumnType.UI1 or ColumnType.I1 or ColumnType.I2 or ColumnType.UI2 or 
            ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.UI4 or
            ColumnType.I8 or ColumnType.UI8 or ColumnType.BIT 
                => GenerationType.IntGen,
            ColumnType.FLOAT or ColumnType.DOUBLE or ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql
                => GenerationType.FloatGen,
            ColumnType.DECIMAL => GenerationType.DecimalGen,

            ColumnType.DATE or ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.SMALLDATETIME_mssql => GenerationType.DateTimeGen,
            ColumnType.TIME or ColumnType.TIMESTAMP => GenerationType.DateTimeGen,

            ColumnType.TIMESTAMP_BIN => GenerationType.ServerGen,
            ColumnType.YEAR => GenerationType.DateTimeGen,
            ColumnType.CHAR or ColumnType.VARCHAR or ColumnType.VARCHARMAX_mssql or
            ColumnType.NCHAR or ColumnType.NVARCHAR or ColumnType.NVARCHARMAX_mssql or 
            ColumnType.TEXT or ColumnType.TINYTEXT_mysql or ColumnType.MEDIUMTEXT_mysql or ColumnType.LONGTEXT_mysql or ColumnType.NTEXT
                => GenerationType.StringGen,
            ColumnType.BOOLEAN => GenerationType.BoolGen,
            ColumnType.BINARY or ColumnType.VARBINARY or ColumnType.VARBINARYMAX_mssql or ColumnType.IMAGE_mssql
                or ColumnType.BLOB or ColumnType.TINYBLOB_mysql or 
                ColumnType.MEDIUMBLOB_mysql or ColumnType.LONGBLOB_mysql or ColumnType.LONG_ora or ColumnType.RAW_ora or
                ColumnType.LONG_RAW_ora => GenerationType.BlobGen,

                ColumnType.TIMESTAMP_WITH_TZ or ColumnType.GUID or ColumnType.SQLVARIANT or ColumnType.XML or ColumnType.ARRAY
                or ColumnType.ENUM or ColumnType.SET_mysql or ColumnType.BFILE_ora or ColumnType.INTERVAL_DAY_SECOND
                or ColumnType.INTERVAL_YEAR_MONTH => GenerationType.None,
        };
    }

    /// <summary>
    /// 次の値を参照します
    /// </summary>
    public abstract Object? GetValue();


    public abstract String Name();

    /// <summary>
    /// Abstract with both accessors, so every subclass must expose the column it fills and must
    /// allow that column to be reassigned.
    /// </summary>
    public abstract TableColumn Column { get;  set; }
}
