/*
 * Describes the cloud distributed database as a target: backtick-quoted identifiers, no statement
 * delimiter and limits on name lengths. DefaultValueString turns a column default into an
 * expression the target accepts, choosing built-in functions by column type, and Escape prepares
 * text for quoted literals. SanitizedDataType maps source types onto I8, FLOAT or DOUBLE, a fixed
 * decimal, NVARCHAR, BOOLEAN, VARBINARY or a timestamp with time zone. Some cases change the type
 * and call the method again, so that the target type's own case settles its sizes.
 */
using Meta.Interfaces;

using System;

using Util;
using Util.Extensions;


namespace Meta.Databases.Spanner;

public class SpannerEngine : BaseEngine
{
    public SpannerEngine() : base() { }

    public override EngineType Type => EngineType.Spanner;

    public override char OpeningDelimiter => '`';
    public override char ClosingDelimiter => '`';

    public override bool SupportsSchemas => true;

    public override int MaxIdentifierLength => 300;

    public override bool CanReadViewsAsTables => true;
    public override bool IsDataWarehouse => true;

    public override int MaxTableNameLength => 1024;

    public override string StatementDelimiter => null;

    public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
    {
        // LiteralString is read before the switch, so defaultValue must not be null.
        var val = defaultValue.LiteralString;
        // Boolean columns are handled first: literal true and false become lowercase keywords, and
        // any other boolean default passes through as its literal text. For other columns the
        // default type decides. Current date and time defaults pick a function by column type, so
        // DATE gets CURRENT_DATE, TIMESTAMP_WITH_TZ gets CURRENT_TIMESTAMP() and any other type
        // falls back to the literal text. Since SanitizedDataType turns every date and time type
        // into TIMESTAMP_WITH_TZ, a sanitized column takes the CURRENT_TIMESTAMP() branch.
        return defaultValue switch
        {
            _ when columnType == ColumnType.BOOLEAN && defaultValue.IsLiteralBoolTrue => "true",
            _ when columnType == ColumnType.BOOLEAN && defaultValue.IsLiteralBoolFalse => "false",
            _ when columnType == ColumnType.BOOLEAN => val,
            _ => defaultValue.Type switch
            {
                DefaultValueType.None => null,
                DefaultValueType.Guid => "GENERATE_UUID()",
                DefaultValueType.LiteralString => SanitizedLiteralValue(defaultValue.LiteralString),
                DefaultValueType.CurrentDate or DefaultValueType.CurrentTime
                     or DefaultValueType.CurrentDateTime or DefaultValueType.CurrentDateTimeUtc =>
                     columnType == ColumnType.TIME ? "CURRENT_TIME"
                    : columnType == ColumnType.DATE ? "CURRENT_DATE"
                    : columnType == ColumnType.DATETIME ? "CURRENT_DATETIME"
                    : columnType == ColumnType.TIMESTAMP_WITH_TZ ? "CURRENT_TIMESTAMP()"
                    : defaultValue.LiteralString,
                DefaultValueType.MinDate => "DATE '1970-01-01'",
                DefaultValueType.User => "SESSION_USER()",
                _ => defaultValue.LiteralString,
            },
        };
    }

    /// <summary>
    /// Backticks are removed outright, and single quotes and backslashes are doubled, so a`b'c\
    /// becomes ab''c\\; a null input returns null, as the attribute declares.
    /// </summary>
    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull(nameof(value))]
    public override string Escape(string value) => value?
            .ReplaceSimple("`", "").ReplaceSimple("'", "''")
            .ReplaceSimple("\\", "\\\\");

    public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
    {
        // Starts from a copy of the source type for this engine; there is no default case, so
        // types not listed in the switch keep what was copied.
        ColumnDataType c = new ColumnDataType(Type).Use(dataType);
        switch (dataType.ColumnType)
        {
            // All signed integer widths, unsigned ones up to four bytes and YEAR become I8; UI8
            // goes to DOUBLE instead, because its range goes past the signed 64-bit maximum.
            case ColumnType.UI1:
            case ColumnType.I1:
            case ColumnType.I2:
            case ColumnType.UI2:
            case ColumnType.I3:
            case ColumnType.UI3:
            case ColumnType.I4:
            case ColumnType.UI4:
            case ColumnType.I8:
            case ColumnType.YEAR:
                c.ColumnType = ColumnType.I8;
                c.ClearSizes();
                break;
            case ColumnType.FLOAT:
            case ColumnType.FLOAT_binprecision:
                // A source precision below 24 stays FLOAT. Otherwise the type becomes DOUBLE and
                // the recursive call lands in the DOUBLE case, which clears sizes, so FLOAT(53)
                // ends as DOUBLE with no sizes.
                if (dataType.Precision < 24)
                {
                    c.ColumnType = ColumnType.FLOAT;
                    c.ClearSizes();
                }
                else
                {
                    c.ColumnType = ColumnType.DOUBLE;
                    c = SanitizedDataType(c, attributes);
                }
                break;
            case ColumnType.UI8:
            case ColumnType.DOUBLE:
                c.ColumnType = ColumnType.DOUBLE;
                c.ClearSizes();
                break;
            case ColumnType.DECIMAL:
                // A scale above 9 moves to DOUBLE through the same recursion; anything else is
                // fixed at precision 38, scale 9. So DECIMAL(10,2) becomes DECIMAL(38,9), while
                // DECIMAL(20,12) becomes DOUBLE.
                if (c.Scale > 9)
                {
                    c.ColumnType = ColumnType.DOUBLE;
                    c = SanitizedDataType(c, attributes);
                }
                else
                {
                    c.Precision = 38;
                    c.Scale = 9;
                }
                break;
            case ColumnType.MONEY_FRAC4:
            case ColumnType.MONEY_FRAC2:
            case ColumnType.SMALLMONEY_mssql:
                c = ColumnDefaultMapping(dataType, attributes);
                break;
            case ColumnType.TIME:
            case ColumnType.TIMESPAN:
            case ColumnType.DATE:
            case ColumnType.DATETIME:
            case ColumnType.DATETIME2_mssql:
            case ColumnType.TIMESTAMP:
            case ColumnType.SMALLDATETIME_mssql:
            case ColumnType.TIMESTAMP_WITH_TZ:
                // Every date and time type, TIME and TIMESPAN included, becomes a timestamp with
                // time zone, with sizes cleared.
                c.ColumnType = ColumnType.TIMESTAMP_WITH_TZ;
                c.ClearSizes();
                break;
            case ColumnType.CHAR:
            case ColumnType.VARCHAR:
            case ColumnType.NCHAR:
            case ColumnType.NVARCHAR:
                c.ColumnType = ColumnType.NVARCHAR;
                // The length is run through PrecisionLimit with 1 and 2621440 as its limits, and
                // the scale is dropped.
                c.PrecisionLimit(1, 2621440, 2621440);
                c.ClearScale();
                break;
            case ColumnType.VARCHARMAX_mssql:
            case ColumnType.NVARCHARMAX_mssql:
            case ColumnType.TEXT:
            case ColumnType.TINYTEXT_mysql:
            case ColumnType.MEDIUMTEXT_mysql:
            case ColumnType.LONGTEXT_mysql:
            case ColumnType.NTEXT:
            case ColumnType.CITEXT:
            case ColumnType.SQLVARIANT:
            case ColumnType.HIERARCHYID:
            case ColumnType.GEOGRAPHY:
            case ColumnType.GEOMETRY:
            case ColumnType.XML:
            case ColumnType.INTERVAL:
            case ColumnType.INTERVAL_YEAR_MONTH:
            case ColumnType.INTERVAL_DAY_SECOND:
            case ColumnType.CSTRING:
                // Unbounded text and types with no native counterpart are stored as NVARCHAR at
                // the full 2621440 length.
                c.ColumnType = ColumnType.NVARCHAR;
                c.Precision = 2621440;
                c.ClearScale();
                break;
            case ColumnType.BOOLEAN:
                c.ColumnType = ColumnType.BOOLEAN;
                c.ClearSizes();
                break;
            case ColumnType.BIT:
                c.ColumnType = ColumnType.BOOLEAN;
                // BIT is rewritten as BOOLEAN and passed back in, so the BOOLEAN case clears its
                // sizes.
                c = SanitizedDataType(c, attributes);
                break;
            case ColumnType.VARBINARY:
                c.ColumnType = ColumnType.VARBINARY;
                c.PrecisionLimit(1, 10485760, 10485760);
                c.ClearScale();
                break;
            case ColumnType.BINARY:
            case ColumnType.VARBINARYMAX_mssql:
            case ColumnType.IMAGE_mssql:
            case ColumnType.BLOB:
            case ColumnType.TINYBLOB_mysql:
            case ColumnType.MEDIUMBLOB_mysql:
            case ColumnType.LONGBLOB_mysql:
            case ColumnType.TIMESTAMP_BIN:
            case ColumnType.JSONB:
            case ColumnType.LONG_ora:
            case ColumnType.RAW_ora:
            case ColumnType.LONG_RAW_ora:
            case ColumnType.BFILE_ora:
            case ColumnType.ROWID_ora:
            case ColumnType.UROWID_ora:
            case ColumnType.CIDR_pg:
            case ColumnType.INET_pg:
            case ColumnType.MACADDR_pg:
            case ColumnType.OID_pg:
            case ColumnType.HSTORE_pg:
                // Binary and assorted vendor types become VARBINARY at 10485760 and are passed
                // back in, where the VARBINARY case applies the same length limit and clears the
                // scale.
                c.ColumnType = ColumnType.VARBINARY;
                c.Precision = 10485760;
                c = SanitizedDataType(c, attributes);
                break;
            case ColumnType.VARBIT:
            case ColumnType.GUID:
                c = ColumnDefaultMapping(dataType, attributes);
                break;
        }
        // A result whose Format still equals the default value is reported as Unknown, including
        // results that came back from a recursive call.
        if (c.Format == default)
            c.ColumnType = ColumnType.Unknown;
        return c;
    }
}
