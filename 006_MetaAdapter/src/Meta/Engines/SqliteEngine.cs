/*
 * Maps columns, defaults and literals for SQLite targets, where a declared type only picks one of
 * a few storage classes. SanitizedDataType builds its result fresh from the input and collapses
 * nearly every type onto integer, double, text or blob, keeping DATETIME and CITEXT as names.
 * ParseDefaultValue adds to the base parse by spotting datetime() modifiers in defaults of
 * date/time columns. DefaultValueString writes all current-time kinds as CURRENT_TIMESTAMP, and
 * SqlValue formats DateTime values that go into TEXT columns.
 */
using Meta.Interfaces;
using Meta.Extensions;
using Microsoft.Data.Sqlite;
using Util;
using Util.Extensions;
using System.Globalization;

namespace Meta.Engines;
using static ColumnType;

public class SqliteEngine : BaseEngine
{
    public SqliteEngine() : base() { }

    public override bool SupportsSchemas => false;

    /// <summary>
    /// SQLite has no TRUNCATE statement.
    /// </summary>
    public override bool CanTruncateTable => false;

    public override char ClosingDelimiter => '"';

    public override char OpeningDelimiter => '"';

    public override EngineType Type => EngineType.SQLite;

    public override int MaxIdentifierLength => 1000; // may depend on enterprise / compile-time options?

    public override ColumnDataType SanitizedDataType( ColumnDataType dataType, 
                                                      DatabaseAttributes attributes = null)
    {
        // The result is a SQLite data type filled from the input through Use, without the base
        // mapping; each case below then overrides the type and sizes.
        ColumnDataType result = new ColumnDataType(EngineType.SQLite).Use(dataType);

        switch (dataType.ColumnType)
        {
            // integral types
            case UI1:
            case I1:
            case I2:
            case UI2:
            case I3:
            case UI3:
            case I4:
            case UI4:
            case I8:
            case UI8:
            case YEAR:
            case BIT:
            case BOOLEAN:
            case TIMESTAMP_BIN:
                // SQLite stores integers in up to eight bytes whatever size is declared, so every
                // integral, bit, boolean and binary timestamp type becomes I8 with sizes cleared.
                result.ColumnType = I8;
                result.ClearSizes();
                break;

            // decimal types
            case FLOAT:
            case FLOAT_binprecision:
            case DECIMAL:
            case MONEY_FRAC4:
            case MONEY_FRAC2:
            case SMALLMONEY_mssql:
                // All decimal and money types become DOUBLE; their precision and scale are not
                // cleared.
                result.ColumnType = DOUBLE;
                break;

            // character types
            // see: https://sqlite.org/forum/info/302fe01b17
            case DATE:
            case DATETIME:
            case DATETIME2_mssql:
            case TIMESTAMP:
            case SMALLDATETIME_mssql:
                // Every date/time type with a date part shares the single DATETIME name.
                result.ColumnType = DATETIME;
                break;

            case TIMESPAN:
            case INTERVAL:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            case TIME:
            case TIMESTAMP_WITH_TZ:
            case CHAR:
            case VARCHAR:
            case VARCHARMAX_mssql:
            case NCHAR:
            case NVARCHAR:
            case NVARCHARMAX_mssql:
            case TEXT:
            case TINYTEXT_mysql:
            case MEDIUMTEXT_mysql:
            case LONGTEXT_mysql:
            case NTEXT:
            case GUID:
            case SQLVARIANT:
            case HIERARCHYID:
            case GEOGRAPHY:
            case GEOMETRY:
            case XML:
            case JSON:
            case JSONB:
            case ENUM:
            case SET_mysql:
            case LONG_ora:
            case ROWID_ora:
            case UROWID_ora:
            case CIDR_pg:
            case INET_pg:
            case MACADDR_pg:
            case HSTORE_pg:
                // Text, structured, spatial, network and identifier types are all stored as TEXT
                // without sizes.
                result.ColumnType = TEXT;
                result.ClearSizes();
                break;

            case CITEXT:
                // CITEXT keeps its own name rather than becoming TEXT.
                result.ColumnType = CITEXT; // although we could use COLLATED BINARY / NOCASE..
                break;

            case VARBIT:
            case BINARY:
            case VARBINARY:
            case VARBINARYMAX_mssql:
            case IMAGE_mssql:
            case BLOB:
            case TINYBLOB_mysql:
            case MEDIUMBLOB_mysql:  
            case LONGBLOB_mysql:
            case RAW_ora:
            case LONG_RAW_ora:
            case OID_pg:
                // All binary types, bit strings included, are stored as BLOB without sizes.
                result.ColumnType = BLOB;
                result.ClearSizes();
                break;
        }

        // fallback
        if (result.Format == Meta.Model.DataTypeSizeFormat.Unknown)
        {
            // Whatever case ran, a result whose Format is still Meta.Model.DataTypeSizeFormat.Unknown is marked
            // Unknown.
            result.ColumnType = Unknown;
        }
        return result;
    }

    public override DefaultValue ParseDefaultValue(string value, ColumnType columnType)
    {
        var result = base.ParseDefaultValue(value, columnType);

        // The modifier checks are plain substring matches, so the arguments must be written with
        // ", " between them; for example 'now','utc' with no space after the comma is not matched
        // and keeps the type set by the base parse.
        if (columnType.IsDateTime())
        {
            if (value.ContainsSimple("'now', 'utc'"))
            {
                result.Type = DefaultValueType.CurrentDateTimeUtc;
            }
            else if (value.ContainsSimple("'now', 'localtime'"))
            {
                result.Type = DefaultValueType.CurrentDateTime;
            }
            else if (value.ContainsSimple("'unixepoch'"))
            {
                result.Type = DefaultValueType.CurrentTime;
            }
        }

        return result;
    }

    public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
    {
        // Each kind of current date or time becomes CURRENT_TIMESTAMP; Guid and User defaults give
        // an empty string because SQLite has no built-in default function for them.
        string result = defaultValue.Type switch
        {
            DefaultValueType.None => string.Empty,
            DefaultValueType.LiteralString => SanitizedLiteralValue(defaultValue.LiteralString),
            DefaultValueType.CurrentDate => "(CURRENT_TIMESTAMP)",
            DefaultValueType.CurrentTime => "(CURRENT_TIMESTAMP)",
            DefaultValueType.CurrentDateTime => "(CURRENT_TIMESTAMP)",
            DefaultValueType.CurrentDateTimeUtc => "(CURRENT_TIMESTAMP)",
            DefaultValueType.MinDate => "'1970-01-01'",
            DefaultValueType.Guid => string.Empty, 
            DefaultValueType.User => string.Empty,
            _ => defaultValue.LiteralString,
        };

        return result;
    }

    public override string SqlValue(SimpleDataType dataType, bool notNull, object value)
    {
        switch (dataType.Type)
        {
            case TEXT:
                if (value is DateTime dt)
                {
                    // A DateTime with no milliseconds is written in the seconds format. Otherwise
                    // the millisecond format is used with its last character removed.
                    if (dt.Millisecond == 0)
                        return $"'{dt.ToString(MetaBase.DateTimeFormatSec, CultureInfo.InvariantCulture)}'";
                    return $"'{dt.ToString(MetaBase.DateTimeFormatMs, CultureInfo.InvariantCulture).RemoveLast(1)}'";
                }
                // A DateTimeOffset always uses the millisecond format in full.
                if (value is DateTimeOffset dto)
                    return $"'{dto.ToString(MetaBase.DateTimeFormatMs, CultureInfo.InvariantCulture)}'";
                break;
        }
        // Values for other column types, and non-date values in TEXT columns, are formatted by the
        // base class.
        return base.SqlValue(dataType, notNull, value);
    }
}
