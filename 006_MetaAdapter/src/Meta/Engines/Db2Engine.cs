/*
 * Maps source column types onto the types Db2Engine accepts, and reads and writes column defaults
 * and binary literals for it. SanitizedDataType starts each column from a fresh ColumnDataType for
 * the engine's Type and rewrites its type and sizes case by case. When a length pushes a type past
 * its cut-off, the method switches to a wider type and calls itself again, so CHAR can climb to
 * VARCHAR and then TEXT. ParseDefaultValue turns default text into a DefaultValue with a
 * recognised type or a literal, and DefaultValueString turns such a value back into SQL keywords
 * or sanitized literal text.
 */
using Meta.Extensions;
using Meta.Interfaces;
using Util;
using Util.Extensions;

namespace Meta.Engines;

public class Db2Engine : BaseEngine
{
    /// <summary>
    /// Set once by the constructor and reported by Type, so these rules serve whichever EngineType
    /// the caller builds this engine for.
    /// </summary>
    readonly EngineType engineType;

    public Db2Engine(EngineType type)
    {
        engineType = type;
    }

    public override EngineType Type => engineType;
    public override bool SupportsSchemas => true;
    public override char ClosingDelimiter => '"';
    public override char OpeningDelimiter => '"';
    public override int MaxIdentifierLength => 64;

    /// <summary>
    /// Double quotes inside a name are doubled after base escaping, so the name stays between the
    /// double-quote delimiters; a null from base.Escape stays null.
    /// </summary>
    public override string Escape(string value) => base.Escape(value)?.Replace("\"", "\"\"");

    public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
    {
        // Every branch edits this copy, built for the engine's Type, rather than dataType; types
        // that no case names keep whatever Use carried over from the input.
        ColumnDataType rt = new ColumnDataType(Type).Use(dataType);
        switch (dataType.ColumnType)
        {
            case ColumnType.BIT:
                rt.ColumnType = ColumnType.BOOLEAN;
                break;
            // One-byte integers widen to I2, and each unsigned size moves up to the next larger
            // signed size; sizes are cleared so no length from the source type rides along.
            case ColumnType.UI1 or ColumnType.I1:
                rt.ColumnType = ColumnType.I2;
                rt.ClearSizes();
                break;
            case ColumnType.I2 or ColumnType.I4 or ColumnType.I8:
                rt.ClearSizes();
                break;
            case ColumnType.UI2 or ColumnType.I3 or ColumnType.UI3:
                rt.ColumnType = ColumnType.I4;
                rt.ClearSizes();
                break;
            case ColumnType.UI4 or ColumnType.UI8:
                rt.ColumnType = ColumnType.I8;
                rt.ClearSizes();
                break;
            case ColumnType.YEAR:
                rt.ColumnType = ColumnType.I4;
                rt.ClearSizes();
                break;
            case ColumnType.FLOAT or ColumnType.FLOAT_binprecision or ColumnType.DOUBLE:
                rt.ColumnType = ColumnType.DOUBLE;
                rt.ClearSizes();
                break;
            // PrecisionLimit(31) runs first, so ScaleLimit reads the precision left after that
            // call as the upper bound for the scale, whose lower bound is 0.
            case ColumnType.DECIMAL:
                rt.PrecisionLimit(31);
                rt.ScaleLimit(0, rt.Precision);
                break;
            // Money types, like the interval and GUID types below, are not rewritten here; they
            // are handed to ColumnDefaultMapping with the same attributes, and its result replaces
            // the working copy entirely.
            case ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql:
                rt = ColumnDefaultMapping(dataType, attributes);
                break;
            case ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.TIMESTAMP
                or ColumnType.SMALLDATETIME_mssql or ColumnType.TIMESTAMP_WITH_TZ:
                rt.ColumnType = ColumnType.TIMESTAMP;
                break;
            case ColumnType.TIMESPAN or ColumnType.INTERVAL:
                rt = ColumnDefaultMapping(dataType, attributes);
                break;
            // Length-driven promotion: when PrecisionIsLarger reports a length beyond the cut-off,
            // the type switches to the next wider one and the whole method runs again on the
            // result. For CHAR(40000) the path is CHAR to VARCHAR, since 40000 exceeds 255, then
            // VARCHAR to TEXT, since it exceeds 32672, and the TEXT case then clears the sizes.
            case ColumnType.CHAR:
                if (rt.PrecisionIsLarger(255))
                {
                    rt.ColumnType = ColumnType.VARCHAR;
                    rt = SanitizedDataType(rt, attributes);
                }

                break;
            // NCHAR and NVARCHAR use cut-offs of 127 and 16336, about half the CHAR and VARCHAR
            // ones, and promote to NVARCHAR and then to NTEXT.
            case ColumnType.NCHAR:
                if (rt.PrecisionIsLarger(127))
                {
                    rt.ColumnType = ColumnType.NVARCHAR;
                    rt = SanitizedDataType(rt, attributes);
                }

                break;
            case ColumnType.VARCHAR:
                if (rt.PrecisionIsLarger(32672))
                {
                    rt.ColumnType = ColumnType.TEXT;
                    rt = SanitizedDataType(rt, attributes);
                }

                break;
            case ColumnType.NVARCHAR:
                if (rt.PrecisionIsLarger(16336))
                {
                    rt.ColumnType = ColumnType.NTEXT;
                    rt = SanitizedDataType(rt, attributes);
                }

                break;
            // Unbounded text types end on TEXT or NTEXT with their sizes cleared; these cases end
            // the promotion chains, so the recursion stops here.
            case ColumnType.VARCHARMAX_mssql or ColumnType.TEXT:
                rt.ColumnType = ColumnType.TEXT;
                rt.ClearSizes();
                break;
            case ColumnType.NVARCHARMAX_mssql or ColumnType.TINYTEXT_mysql or ColumnType.MEDIUMTEXT_mysql
                or ColumnType.LONGTEXT_mysql or ColumnType.NTEXT or ColumnType.CITEXT or ColumnType.SQLVARIANT
                or ColumnType.GEOGRAPHY or ColumnType.GEOMETRY or ColumnType.JSON or ColumnType.JSONB
                or ColumnType.LONG_ora or ColumnType.HSTORE_pg:
                rt.ColumnType = ColumnType.NTEXT;
                rt.ClearSizes();
                break;
            // The value becomes VARCHAR(255) and its default is dropped; the recursive call sees
            // 255, which is under the VARCHAR cut-off, so it only normalizes the copy.
            case ColumnType.HIERARCHYID:
                rt.ColumnType = ColumnType.VARCHAR;
                rt.Precision = 255;
                rt.DefaultValue = null;
                rt = SanitizedDataType(rt, attributes);
                break;
            // Network address types become VARCHAR(50) and the row id types become CHAR(18), and
            // each result goes back through the method so the length meets the CHAR and VARCHAR
            // rules.
            case ColumnType.CIDR_pg or ColumnType.INET_pg or ColumnType.MACADDR_pg:
                rt.ColumnType = ColumnType.VARCHAR;
                rt.Precision = 50;
                rt = SanitizedDataType(rt, attributes);
                break;
            case ColumnType.ROWID_ora or ColumnType.UROWID_ora:
                rt.ColumnType = ColumnType.CHAR;
                rt.Precision = 18;
                rt = SanitizedDataType(rt, attributes);
                break;
            case ColumnType.GUID:
                rt = ColumnDefaultMapping(dataType, attributes);
                break;
            // Fixed binary longer than 255 becomes VARBINARY, and VARBINARY longer than 32704
            // becomes BLOB, by the same switch-then-recurse path used for text.
            case ColumnType.BINARY:
                if (rt.PrecisionIsLarger(255))
                {
                    rt.ColumnType = ColumnType.VARBINARY;
                    rt = SanitizedDataType(rt, attributes);
                }

                break;
            case ColumnType.VARBINARY:
                if (rt.PrecisionIsLarger(32704))
                {
                    rt.ColumnType = ColumnType.BLOB;
                    rt = SanitizedDataType(rt, attributes);
                }

                break;
            // Large-object, image, binary timestamp, OID and user-defined types all collapse into
            // BLOB without a size.
            case ColumnType.VARBINARYMAX_mssql or ColumnType.IMAGE_mssql or ColumnType.BLOB or
                ColumnType.TINYBLOB_mysql or ColumnType.MEDIUMBLOB_mysql or ColumnType.LONGBLOB_mysql or
                ColumnType.TIMESTAMP_BIN or ColumnType.LONG_RAW_ora or ColumnType.OID_pg
                or ColumnType.UserDefinedType:
                rt.ColumnType = ColumnType.BLOB;
                rt.ClearSizes();
                break;
            // RAW_ora re-enters the method as BINARY, so its length decides between BINARY,
            // VARBINARY and BLOB.
            case ColumnType.RAW_ora:
                rt.ColumnType = ColumnType.BINARY;
                rt = SanitizedDataType(rt, attributes);
                break;
            case ColumnType.VARBIT:
                rt = ColumnDefaultMapping(dataType, attributes);
                break;
        }
                
        // Whatever the switch produced, a result whose Format is Unknown is given
        // ColumnType.Unknown, so its ColumnType and Format agree.
        if (rt.Format == Meta.Model.DataTypeSizeFormat.Unknown)
        {
            rt.ColumnType = ColumnType.Unknown;
        }

        return rt;
    }

    /// <summary>
    /// All three binary types are written as a BLOB(...) literal wrapped around the hex text of the
    /// bytes from Util.Helper.AsBytes; every other type uses the base formatting.
    /// </summary>
    public override string SqlValue(SimpleDataType dataType, bool notNull, object? value)
    {
        return dataType.Type switch
        {
            ColumnType.BLOB => $"BLOB({Util.Helper.AsBytes(value).AsBytesHexString()})",
            ColumnType.BINARY => $"BLOB({Util.Helper.AsBytes(value).AsBytesHexString()})",
            ColumnType.VARBINARY => $"BLOB({Util.Helper.AsBytes(value).AsBytesHexString()})",
            _ => base.SqlValue(dataType, notNull, value)
        };
    }

    /// <summary>
    /// An empty or whitespace default, or one that reads null after trimming, returns the
    /// DefaultValue as constructed, with no LiteralString set.
    /// </summary>
    public override DefaultValue ParseDefaultValue(string? value, ColumnType columnType)
    {
        DefaultValue v = new((IUnderstandsDefaultValue) this);
        if (value.IsNullOrWhiteSpace())
            return v;

        // The text is trimmed, stripped of wrapping brackets by TrimWrappingBrackets, and trimmed
        // again, so padding inside the brackets does not spoil the keyword checks.
        value = value!.Trim().TrimWrappingBrackets().Trim();
        if (value.IsNullOrWhiteSpace() || value.EqualsSimple("null"))
            return v;

        // The literal is stored before the keyword checks, so a default recognised as a keyword
        // still keeps its original text.
        v.LiteralString = value;

        // Each check first removes every opening parenthesis and then compares the text against a
        // small set of synonyms. Text that matches none keeps the type the DefaultValue was
        // constructed with and carries only its LiteralString.
        if (Util.Helper.StrEqAnyI(value.Replace("(", string.Empty), "current_date", "today"))
            v.Type = DefaultValueType.CurrentDate;
        else if (Util.Helper.StrEqAnyI(value.Replace("(", string.Empty), "current_timestamp", "current_datetime"))
            v.Type = DefaultValueType.CurrentDateTime;
        else if (Util.Helper.StrEqAnyI(value.Replace("(", string.Empty), "current_time", "timeofday"))
            v.Type = DefaultValueType.CurrentTime;
        else if (Util.Helper.StrEqAnyI(value.Replace("(", string.Empty), "session_user", "username", "user"))
            v.Type = DefaultValueType.User;

        return v;
    }

    /// <summary>
    /// Both the local and the UTC timestamp kinds become CURRENT_TIMESTAMP, Guid and None give an
    /// empty string, and a literal passes through SanitizedLiteralValue, with a null result turned
    /// into an empty string. Types the switch does not list fall back to the raw LiteralString.
    /// </summary>
    public override string DefaultValueString(IDefaultValue? defaultValue, ColumnType columnType)
    {
        switch (defaultValue!.Type)
        {
            case DefaultValueType.CurrentDate:
                return "CURRENT_DATE";
            case DefaultValueType.CurrentDateTime:
                return "CURRENT_TIMESTAMP";
            case DefaultValueType.CurrentDateTimeUtc:
                return "CURRENT_TIMESTAMP";
            case DefaultValueType.CurrentTime:
                return "CURRENT_TIME";
            case DefaultValueType.Guid:
                return string.Empty;
            case DefaultValueType.LiteralString:
                return SanitizedLiteralValue(defaultValue.LiteralString) ?? string.Empty;
            case DefaultValueType.None:
                return string.Empty;
            case DefaultValueType.User:
                return "USER";
        }

        return defaultValue.LiteralString!;
    }
}
