/*
 * Builds the SQL Server form of column types, literal values and column defaults for schemas and
 * data coming from other engines. SanitizedDataType starts from the base mapping and rewrites the
 * type, precision and scale so a valid SQL Server column can be declared. Character and binary
 * lengths past the page limit switch to the MAX types and go through the method again. SqlValue
 * renders a runtime value as a T-SQL literal. ParseDefaultValue reads a stored default expression
 * into a DefaultValue, and DefaultValueString turns one back into T-SQL, so the defaults it
 * recognises can be read and written again.
 */
using Microsoft.Data.SqlClient;
using Meta.Interfaces;
using System.Text;
using Meta.Extensions;
using Util;
using Util.Extensions;
using Microsoft.Win32;
using System.Diagnostics.CodeAnalysis;
using System.Collections.Frozen;

namespace Meta.Engines;
using static ColumnType;


public class SqlServerEngine : BaseEngine
{
    public SqlServerEngine() : base() { }
    public override char OpeningDelimiter => '[';
    public override char ClosingDelimiter => ']';

    public override int MaxIdentifierLength => 128;

    public override EngineType Type => EngineType.SQLServer;

    public override bool AlwaysUsesEncryption => true;

    public override bool SupportsSchemas => true;

    public override bool CanReadViewsAsTables => true;

    public override bool SupportsCommentsCreation => true;

    /// <summary>
    /// Cleans the identifier text for the given object kind, then shortens it; the default of -1
    /// means the engine's own 128-character limit applies.
    /// </summary>
    public override string Sanitized(string originalName,
                                     int maxIdentifierLength = -1,
                                     MetadataObjectType? metaType = null)
    {
        string name = SanitizedIdentifierText(originalName, metaType);
        int maxLength = (maxIdentifierLength == -1) ? this.MaxIdentifierLength : maxIdentifierLength;
        return name.ShortenedTo(maxLength);
    }

    public override ColumnDataType SanitizedDataType( ColumnDataType dataType,
                                                      DatabaseAttributes attributes = null)
    {
        // Each case below changes only what SQL Server needs, so any type not listed keeps
        // whatever the base mapping produced.
        ColumnDataType result = base.SanitizedDataType(dataType, attributes);

        switch (dataType.ColumnType)
        {
            // integral types
            case BOOLEAN:
                // SQL Server has no boolean column type, so booleans become BIT with precision 1.
                result.ColumnType = BIT;
                result.Precision = 1;
                break;

            // The signed one-byte type is widened to I2 so negative values still fit, while UI1
            // below keeps its own type.
            case I1:
                result.ColumnType = I2;
                result.ClearSizes();
                break;

            case I2:
            case I4:
            case I8:
            case UI1:
                result.ClearSizes();
                break;

            // Unsigned 16- and 24-bit values and YEAR can exceed the two-byte signed range, for
            // example 65535 for UI2, so they widen to I4.
            case UI2:
            case I3:
            case UI3:
            case YEAR:
                result.ColumnType = I4;
                result.ClearSizes();
                break;

            case UI4:
            case UI8:
                result.ColumnType = I8;
                result.ClearSizes();
                break;

            // decimal types
            case FLOAT:
                result.ColumnType = FLOAT;
                // Precision -1 means none was given, so only a real precision is bounded to the 1
                // to 53 range that FLOAT accepts.
                if (result.Precision > -1) result.PrecisionLimit(1, 53);
                break;

            case FLOAT_binprecision:
                result.ColumnType = FLOAT;
                // This type carries its precision in binary digits, which is converted to decimal
                // digits before it is used as a FLOAT precision.
                result.Precision = OracleEngine.FromBinaryToDecimalPrecision(result.Precision);
                break;

            case DOUBLE:
                result.ColumnType  = FLOAT;
                // FLOAT(53) is SQL Server's eight-byte floating type, the same width as a double.
                result.Precision = 53;
                break;

            case DECIMAL:
                if (result.Precision != -1)
                {
                    result.PrecisionLimit(38);
                    // replacing negative scale with something SQL Server would understand
                    if (result.Scale < -1)
                    {
                        // A negative scale rounds to the left of the point, so it is moved into
                        // the precision: precision 5 with scale -2 becomes precision 7 with scale
                        // 0. Scale -1 is taken as unset and does not enter here.
                        result.Precision -= result.Scale; // -(-x) = +x
                        result.Scale = 0;
                        // Widening can push the precision past 38 again, for example 36 with scale
                        // -4 gives 40, so it is limited a second time.
                        result.PrecisionLimit(38);
                    }
                }
                break;

            case RAW_ora:
                result.ColumnType = VARBINARY;
                break;

            case MONEY_FRAC2:
                // MONEY_FRAC2 becomes an exact DECIMAL(19,2), while MONEY_FRAC4 below keeps its
                // own type.
                result.ColumnType = DECIMAL;
                result.Precision = 19;
                result.Scale = 2; 
                break;

            case MONEY_FRAC4:
                result.ColumnType = MONEY_FRAC4;
                break;

            // character types
            case CHAR:
            case VARCHAR:
                // Lengths over 8000 cannot be declared for CHAR or VARCHAR, so the column becomes
                // VARCHAR(MAX) and goes through this method again; the recursion ends because the
                // MAX type does not match this case.
                if (result.PrecisionIsLarger(8000))
                {
                    result.ColumnType = VARCHARMAX_mssql;
                    result = SanitizedDataType(result, attributes);
                }
                break;

            case NCHAR:
            case NVARCHAR:
                // Unicode types take two bytes per character, so their declared limit is 4000
                // rather than 8000.
                if (result.PrecisionIsLarger(4000))
                {
                    result.ColumnType = NVARCHARMAX_mssql;
                    result = SanitizedDataType(result, attributes);
                }
                break;

            case TEXT:
            case CITEXT:
            case ARRAY:
            case LONG_ora:
            case HSTORE_pg:
                // Unbounded text, arrays and key-value data go to VARCHAR(MAX) with sizes cleared,
                // since the MAX type takes no length.
                result.ColumnType = VARCHARMAX_mssql;
                result.ClearSizes();
                break;

            case TINYTEXT_mysql:
            case MEDIUMTEXT_mysql:
            case LONGTEXT_mysql:
            case NTEXT:
            case JSON:
            case JSONB:
                // These types go to the Unicode NVARCHAR(MAX) instead.
                result.ColumnType = NVARCHARMAX_mssql;
                result.ClearSizes();
                break;

            case TIME:
                result.ColumnType = TIME;
                break;

            // date & time
            case DATETIME:
            case DATETIME2_mssql:
            case TIMESTAMP:
                // DATETIME2(7) is used only when the attributes report at least the version
                // compared here; with null attributes the comparison with true fails and plain
                // DATETIME without sizes is used.
                if (attributes?.VersionAtLeast("13.3.5026.0.V3") == true)
                {
                    result.ColumnType = DATETIME2_mssql;
                    result.Precision = 7;
                    result.Scale = -1;
                }
                else
                {
                    result.ColumnType = DATETIME;
                    result.ClearSizes();
                }
                break;

            case TIMESTAMP_WITH_TZ:
                if (attributes?.VersionAtLeast("13.3.5026.0.V3") == true)
                {
                    // DATETIMEOFFSET allows 0 to 7 fractional digits, so the precision is bounded
                    // to that range.
                    result.PrecisionLimit(0, 7, 7);
                    result.Scale = -1;
                }
                else
                {
                    result.ClearSizes();
                }
                break;


            case TIMESPAN:
            case INTERVAL:
                // The whole result is replaced by the engine's default mapping, which drops
                // anything the base mapping produced.
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            // binary types
            case BINARY:
            case VARBINARY:
                if (result.PrecisionIsLarger(8000))
                {
                    result.ColumnType = VARBINARYMAX_mssql;
                    result = SanitizedDataType(result, attributes);
                }
                break;

            case VARBINARYMAX_mssql:
            case IMAGE_mssql:
            case BLOB:
            case TINYBLOB_mysql:
            case MEDIUMBLOB_mysql:
            case LONGBLOB_mysql:
            case LONG_RAW_ora:
            case OID_pg:
            case UserDefinedType:
                // Large and opaque binary data, user-defined types included, is stored as
                // VARBINARY(MAX) without sizes.
                result.ColumnType = VARBINARYMAX_mssql;
                result.ClearSizes();
                break;

            case VARBIT:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            // enumerateds
            case ENUM:
            case SET_mysql:
                // Enumerated and set values are stored as their text in VARCHAR(255).
                result.ColumnType = VARCHAR;
                result.Precision = 255;
                break;

            // special types
            case INTERVAL_YEAR_MONTH:
                // Year-month intervals are kept as text of up to 13 characters.
                result.ColumnType = VARCHAR;
                result.Precision = 13;
                result.Scale = -1;
                break;

            case INTERVAL_DAY_SECOND:
                result.ColumnType = VARCHAR;
                result.Precision = 29; // ODBC _to_char(Int64.MaxValue, "+++++99 09:59:59.999999999")
                break;

            case ROWID_ora:
            case UROWID_ora:
                // Row identifiers are kept as fixed-length 18-character text.
                result.ColumnType = CHAR;
                result.Precision = 18;
                result.Scale = -1;
                break;

            case CIDR_pg:
            case INET_pg:
            case MACADDR_pg:
                result.ColumnType = VARCHAR;
                result.Precision = 50;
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

    /// <summary>
    /// Types that SQL Server cannot use as index key columns. The set is frozen once per instance
    /// because it is only ever read.
    /// </summary>
    readonly FrozenSet<ColumnType> _nonIndexableTypes = new ColumnType[] 
    {
        VARCHARMAX_mssql, VARBINARYMAX_mssql, GEOMETRY, TEXT, NTEXT, IMAGE_mssql
    }.ToFrozenSet();
    public override FrozenSet<ColumnType> NonIndexableTypes => _nonIndexableTypes;

    public override string SqlValue(SimpleDataType dataType, bool notNull, object value)
    {
        // Null values are handled by the base class before the switch, so no case below has to
        // deal with DBNull.
        if (value.IsDbNull()) return base.SqlValue(dataType, notNull, value);

        switch (dataType.Type)
        {
            case NCHAR:
            case NVARCHAR:
            case NVARCHARMAX_mssql:
            case NTEXT:
            case SQLVARIANT:
                var escaped = base.SqlValue(dataType, notNull, value);
                // The N prefix is put before the base literal so SQL Server reads it as Unicode
                // text rather than in the database code page.
                return $"N{escaped}";

            case XML:
                {
                    // Byte content is decoded as UTF-8. An N'...' literal is UTF-16 text, so a
                    // declared encoding that differs would make SQL Server fail to parse the XML;
                    // the declaration is cut for that reason before the text is escaped.
                    string content = value is byte[] b ? Encoding.UTF8.GetString(b) : value.ToString();
                    return $"N'{Escape(XmlWithoutDeclaredEncoding(content))}'";
                }

            case TIME:
                // Each date/time type gets the fractional digits it stores; the datetime cases
                // also pass the year range that the target type accepts.
                return $"'{value.ToSqlTime(7)}'";

            case DATETIME:
                return $"'{value.ToSqlDateTime(3, 1753, 9999)}'";

            case SMALLDATETIME_mssql:
                return $"'{value.ToSqlDateTime(3, 1900, 2079)}'";

            case DATETIME2_mssql:
                return $"'{value.ToSqlDateTime(7, 1, 9999)}'"; 

            case TIMESTAMP_WITH_TZ:
                return $"'{value.ToSqlDateTimeTz(7)}'";

            case BINARY:
            case VARBINARY:
            case VARBINARYMAX_mssql:
            case IMAGE_mssql:
            case BLOB:
            case TINYBLOB_mysql:
            case MEDIUMBLOB_mysql:
            case LONGBLOB_mysql:
            case RAW_ora:
                // Binary values are written as an unquoted 0x hex literal, which SQL Server reads
                // as bytes.
                return $"0x{Util.Helper.AsBytes(value).AsBytesHexString()}";
            case BOOLEAN:
                // The null-coalescing operator binds before the conditional, so a value that gives
                // null becomes false and is written as "0".
                return value.ToBoolNullable() ?? false ? "1" : "0";

            case TIMESTAMP_BIN:
                return "CURRENT_TIMESTAMP";

            case GUID:
                return $"'{value.ToGuid()}'";

            case GEOMETRY:
                return $"'{value}'";

            default:
                return base.SqlValue(dataType, notNull, value);
        }
    }

    /// <summary>
    /// Cuts the XML declaration only when the text begins with "&lt;?" and the part before the
    /// first "?&gt;" mentions encoding. For example, &lt;?xml version="1.0"
    /// encoding="utf-8"?&gt;&lt;a/&gt; becomes &lt;a/&gt;, while a declaration without an encoding
    /// is kept.
    /// </summary>
    [return: NotNullIfNotNull(nameof(xml))]
    public static string XmlWithoutDeclaredEncoding(string xml)
    {
        int declarationEnd = xml.StartsWithSimple("<?") ? xml.IndexOfSimple("?>") : -1;
        if (declarationEnd > 0 && xml[..declarationEnd].ContainsSimple("encoding"))
            return xml[(declarationEnd + 2)..];
        return xml;
    }

    public override DefaultValue ParseDefaultValue(string value, ColumnType columnType)
    {
        var result = new DefaultValue(this);

        // Blank input or the NULL keyword gives an empty DefaultValue with no literal and no type.
        if (string.IsNullOrWhiteSpace(value) || value.StrEqI(NullStr)) return result;

        // Stored defaults come wrapped in parentheses, for example (getdate()), and these are
        // removed together with the surrounding whitespace.
        value = value.Trim().TrimWrappingBrackets().Trim();

        if (value.StartsWithSimple("N'") && value.EndsWithSimple('\''))
            value = value[1..];

        // Any value starting with DEFAULT_, in any case, gives an empty default.
        if (value.StartsWith("DEFAULT_", StringComparison.OrdinalIgnoreCase))
        {
            result.Clear();
            return result;
        }

        // The literal is kept as read, quotes included; the function checks below use the unquoted
        // form only to choose the Type.
        result.LiteralString = value;

        var trimmed = value.TrimWrappingSingleQuotes().Replace(DBNullCharReplacement, string.Empty); // some times it returns null terminator symbol

        if (trimmed.StrEqAnyI("getdate()", "current_timestamp", "sysdatetime()"))
        {
            result.Type = DefaultValueType.CurrentDateTime;
        }
        else if (trimmed.StrEqAnyI("getutcdate()", "sysutcdatetime()"))
        {
            result.Type = DefaultValueType.CurrentDateTimeUtc;
        }
        else if (trimmed.StrEqAnyI("(newid())", "newid()"))
        {
            result.Type = DefaultValueType.Guid;
        }

        return result;
    }
    
    public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
    {
        string literalString = defaultValue.LiteralString;
        switch (columnType)
        {
            case DATE or DATETIME2_mssql:
                if (defaultValue.IsLiteral && literalString.StartsWithSimple("(CONVERT(datetime2,"))
                {
                    return literalString[10..]; // nested conversions result into error (9.3.4.5), e.g.
                    // ALTER TABLE [ShadowLand].[CheckUseTypes.3] ADD DEFAULT (CONVERT([datetime2],CONVERT([datetime2],'2024-12-19 14:28:44.2669888',(0))+getutcdate(),(0))) FOR [DATETIME2_2];
                }
                // A quoted literal 10 or 12 characters long, such as an eight-digit or a dashed
                // ten-character date in quotes, is returned as is without going through the
                // general mapping below.
                if (defaultValue.IsLiteral && literalString.Length is 10 or 12 && literalString.StartsWithSimple('\''))
                {
                    return literalString;
                }
                break;
            // Bit defaults of 1 or 0 are returned bare so the literal branch below does not quote
            // them.
            case BIT when literalString.EqualsSimple("1"):
                return "1";
            case BIT when literalString.EqualsSimple("0"):
                return "0";
        }

        // A literal that is already quoted, with or without the N prefix, is kept; any other
        // literal is escaped and sanitised. All kinds of current date and time collapse to
        // CURRENT_TIMESTAMP, and MinDate gives an empty string for column types without a
        // minimum-date form.
        string result = defaultValue.Type switch
        {
            DefaultValueType.None => string.Empty,
            DefaultValueType.LiteralString => 
                literalString.EndsWithSimple("'") 
                    && (literalString.StartsWithSimple("N'") || literalString.StartsWithSimple("'")) 
                    ? literalString : SanitizedLiteralValue(Escape(literalString)),

            DefaultValueType.CurrentDate or DefaultValueType.CurrentTime or DefaultValueType.CurrentDateTime
                => "(CURRENT_TIMESTAMP)",

            DefaultValueType.CurrentDateTimeUtc => "(GETUTCDATE())",
            DefaultValueType.MinDate => columnType switch
            {
                DATE => "('00010101')",
                DATETIME2_mssql => "('00010101')",
                DATETIME => "('18000101 00:00:00.000')",
                SMALLDATETIME_mssql => "('19000101')",
                _ => string.Empty, 
            },
            DefaultValueType.Guid => "newid()",
            DefaultValueType.User => $"(SUSER_SNAME())",
            _ => literalString,
        };

        return result;
    }


}
