/*
 * Converts column types, default values and literal values into the forms this target engine
 * accepts, and reports capabilities such as no schemas, no table truncation and comment creation.
 * SanitizedDataType rewrites a new type bound to this engine per source type and uses
 * attributes.MajorVersion to decide whether BOOLEAN exists. It re-enters itself when binary types
 * have first been turned into CHAR or VARCHAR with the OCTETS character set, so the length caps
 * apply. ParseDefaultValue and DefaultValueString map current-timestamp keywords to and from
 * DefaultValueType, and SqlValue writes DATE values as quoted literals, leaving other types to the
 * base engine.
 */
using System;
using Meta;
using Util;
using Util.Extensions;

namespace Meta.Engines;

public class InterbaseEngine : BaseEngine
{
    public InterbaseEngine()
    {
    }

    public override bool SupportsSchemas => false;
    public override bool CanReadViewsAsTables => true;
    public override bool CanTruncateTable => false;
    public override bool SupportsCommentsCreation => true;
    public override ColumnDataType SanitizedDataType(ColumnDataType dataType,
        DatabaseAttributes? attributes = null)
    {
        // Uses EngineType.Interbase directly, the same value the Type property returns.
        var r = new ColumnDataType(EngineType.Interbase).Use(dataType);


        switch (dataType.ColumnType)
        {
            // BOOLEAN is only 7 and above
            case ColumnType.BIT:
            case ColumnType.BOOLEAN:
                // With attributes null, null >= 7 is false, so the column falls back to I2;
                // MajorVersion 7 or higher keeps BOOLEAN, and 6 gives I2.
                r.ColumnType = attributes?.MajorVersion >= 7 ? ColumnType.BOOLEAN : ColumnType.I2;
                break;
            // ——— binned‐down integers → SMALLINT / INTEGER / BIGINT ———
            case ColumnType.UI1:
            case ColumnType.I1:
            case ColumnType.I2:
                r.ColumnType = ColumnType.I2;
                r.ClearSizes();
                break;
            case ColumnType.UI2: // 2-byte unsigned → INTEGER
            case ColumnType.I3:  // 3-byte   → 4-byte
            case ColumnType.UI3: // unsigned 3-byte → 4-byte
            case ColumnType.I4:  // true 4-byte → INTEGER
            case ColumnType.YEAR: // 4-byte → INTEGER
                // I4 is listed too so that a true INTEGER also loses its size values.
                r.ColumnType = ColumnType.I4;
                r.ClearSizes();
                break;
            case ColumnType.UI4:  // unsigned 4-byte → BIGINT
            case ColumnType.I8:   // 8-byte → BIGINT
            case ColumnType.UI8:  // unsigned 8-byte → BIGINT
                r.ColumnType = ColumnType.I8;
                r.ClearSizes();
                break;

            // — only binary-or-less precision floats are REAL, otherwise actually a DOUBLE PRECISION
            case ColumnType.FLOAT:
            case ColumnType.FLOAT_binprecision:
                r.ColumnType = ColumnType.FLOAT;
                // The test has to run before ClearSizes wipes the precision: FLOAT(53) becomes
                // DOUBLE, FLOAT(24) or lower stays FLOAT, and neither keeps a size.
                if (r.Precision > 24)
                {
                    r.ColumnType = ColumnType.DOUBLE;
                }

                r.ClearSizes();
                break;
            // date/time types → TIMESTAMP
            case ColumnType.DATETIME:
            case ColumnType.DATETIME2_mssql:
            case ColumnType.SMALLDATETIME_mssql:
            case ColumnType.TIMESTAMP_WITH_TZ:
                // Date-time variants, including the time zone form, become TIMESTAMP, so no zone
                // offset is part of the type.
                r.ColumnType = ColumnType.TIMESTAMP;
                break;
            case ColumnType.TIMESPAN:
            case ColumnType.INTERVAL:
                // Replaces r entirely with the base mapping built from the source dataType.
                r = ColumnDefaultMapping(dataType, attributes);
                break;

            // ——— NUMERIC/DECIMAL precision capped at 18 ———
            case ColumnType.DECIMAL:
                // Example: DECIMAL(30,6) becomes DECIMAL(18,6).
                r.Precision = Math.Min(18, r.Precision); // keep NUMERIC if precision ≤18
                break;

            // ——— all up to 32,765 chars → CHAR / VARCHAR ———
            case ColumnType.CHAR:
                // The cap reads dataType.Precision, which in a recursive call is the outer r, so
                // CHAR(40000) becomes CHAR(32765).
                r.Precision =
                    Math.Min(dataType.Precision, 32765);
                break;

            case ColumnType.VARCHAR:
                r.Precision =
                    Math.Min(dataType.Precision, 32765);
                break;

            // NCHAR/NVARCHAR → CHAR / VARCHAR CHARACTER SET UTF8
            // Interbase doesn't have NCHAR or NVARCHAR, so we need to use the CHARACTER SET UTF8 clause
            case ColumnType.NCHAR:
                r.ColumnType = ColumnType.CHAR;
                r.Charset = "UTF8";
                r.Precision =
                    Math.Min(dataType.Precision, 32765);
                break;

            case ColumnType.NVARCHAR:
                r.ColumnType = ColumnType.VARCHAR;
                r.Charset = "UTF8";
                r.Precision =
                    Math.Min(dataType.Precision, 32765);
                break;

            // BINARY-type strings (char-32765 or varchar-32765) 
            case ColumnType.RAW_ora:
                r.ColumnType = ColumnType.CHAR;
                r.Charset = "OCTETS";
                // The recursive pass runs the CHAR case, so the 32765 cap applies to the byte
                // length as well; RAW(2000) ends as CHAR(2000), with OCTETS set before the call.
                r = SanitizedDataType(r, attributes);
                break;
            case ColumnType.VARBINARY:
                r.ColumnType = ColumnType.VARCHAR;
                r.Charset = "OCTETS";
                // The recursive pass runs the VARCHAR case, so VARBINARY(50000) ends as
                // VARCHAR(32765).
                r = SanitizedDataType(r, attributes);
                break;
            // Map all of the “huge BLOB” types to BLOB (no size):
            case ColumnType.BINARY:
            case ColumnType.VARBINARYMAX_mssql:
            case ColumnType.IMAGE_mssql:
            case ColumnType.BLOB:
            case ColumnType.TINYBLOB_mysql:
            case ColumnType.MEDIUMBLOB_mysql:
            case ColumnType.LONGBLOB_mysql:
            case ColumnType.TIMESTAMP_BIN:
            case ColumnType.LONG_RAW_ora:
            case ColumnType.OID_pg:
            case ColumnType.UserDefinedType:
                // BINARY joins this BLOB group rather than the OCTETS character path that RAW and
                // VARBINARY take.
                r.ColumnType = ColumnType.BLOB;
                break;
            // GUID / UUID → CHAR(38)
            case ColumnType.GUID:
                r.ColumnType = ColumnType.CHAR;
                r.Precision = 38;
                // The source default is dropped along with the switch to 38-character text.
                r.DefaultValue = null;
                break;

            case ColumnType.MONEY_FRAC4:
            case ColumnType.MONEY_FRAC2:
            case ColumnType.SMALLMONEY_mssql:
                // Interbase has no real “money” type → map to DECIMAL(18,4) or DECIMAL(18,2)
                r.ColumnType = ColumnType.DECIMAL;
                // 18 matches the DECIMAL cap above; MONEY_FRAC2 gives DECIMAL(18,2), and
                // MONEY_FRAC4 or SMALLMONEY give DECIMAL(18,4).
                r.Precision = 18;
                r.Scale = dataType.ColumnType == ColumnType.MONEY_FRAC2 ? 2 : 4;
                break;
            case ColumnType.HIERARCHYID:
                r.ColumnType = ColumnType.VARCHAR;
                r.Precision = 255;
                r.DefaultValue = null;
                break;

            // “Too-large” text types → TEXT
            case ColumnType.VARCHARMAX_mssql:
            case ColumnType.NVARCHARMAX_mssql:
            case ColumnType.TINYTEXT_mysql:
            case ColumnType.MEDIUMTEXT_mysql:
            case ColumnType.LONGTEXT_mysql:
            case ColumnType.NTEXT:
            case ColumnType.CITEXT: // no case-insensitive builtin
            case ColumnType.GEOGRAPHY:
            case ColumnType.GEOMETRY:
            case ColumnType.XML:
            case ColumnType.JSON: // no JSON type per se
            case ColumnType.JSONB: // no JSON type per se
            case ColumnType.LONG_ora:
            case ColumnType.HSTORE_pg:
                // Plain TEXT is not listed among these cases, so it keeps its type and sizes from
                // the source.
                r.ColumnType = ColumnType.TEXT;
                r.ClearSizes();
                break;

            // Oracle ROWID/UROWID → CHAR(18)
            case ColumnType.ROWID_ora:
            case ColumnType.UROWID_ora:
                r.ColumnType = ColumnType.CHAR;
                r.Precision = 18;
                r.Scale = -1;
                break;

            // MySQL ENUM/SET → VARCHAR
            case ColumnType.ENUM:
            case ColumnType.SET_mysql:
                r.ColumnType = ColumnType.VARCHAR;
                r.Precision = 255;
                break;
            // PostgreSQL CIDR / INET / MACADDR → VARCHAR(50)
            case ColumnType.CIDR_pg:
            case ColumnType.INET_pg:
            case ColumnType.MACADDR_pg:
                r.ColumnType = ColumnType.VARCHAR;
                r.Precision = 50;
                break;
            case ColumnType.VARBIT:
                r.ColumnType = ColumnType.VARCHAR;
                r.Charset = "OCTETS";
                // Bits become bytes by integer division plus one: VARBIT(64) gives a 9-byte
                // VARCHAR, VARBIT(10) gives 2, and VARBIT(0) gives 1.
                r.Precision = (r.Precision / 8) + 1;
                break;
        }

        // If the pass-through produced a ColumnFormat of None, force Unknown, otherwise ExportType may become None
        if (r.Format == Meta.Model.DataTypeSizeFormat.Unknown)
        {
            r.ColumnType = ColumnType.Unknown;
        }

        return r;
    }

    public override char ClosingDelimiter => '\"';
    public override char OpeningDelimiter => '\"';

    public override int MaxIdentifierLength => 31;

    public override EngineType Type => EngineType.Interbase;

    // For Interbase, we’ll detect CURRENT_TIMESTAMP keywords and convert them to BaseEngine tokens
    public override DefaultValue ParseDefaultValue(string value, ColumnType columnType)
    {
        var ret = new DefaultValue(this);
        if (string.IsNullOrWhiteSpace(value) || value.StrEqI("null"))
        {
            return ret;
        }

        // The original text is always kept as LiteralString. Type changes only when the value,
        // with wrapping single quotes removed, matches a listed keyword, so 'CURRENT_TIMESTAMP'
        // and CURRENT_DATE both become CurrentDateTime; any other text keeps the Type a new
        // DefaultValue starts with.
        ret.LiteralString = value;

        if (Util.Helper.StrEqAnyI(Util.Helper.TrimWrappingSingleQuotes(value),
                new[] { "CURRENT_TIMESTAMP", "current_timestamp", "CURRENT_DATE" }))
        {
            ret.Type = DefaultValueType.CurrentDateTime;
        }

        return ret;
    }

    /// <summary>
    /// Returns the default text for each kind of default. MinDate becomes a CAST of the earliest
    /// timestamp literal, UTC timestamps share CURRENT_TIMESTAMP, and Guid defaults produce
    /// nothing. Any unlisted kind returns LiteralString unchanged.
    /// </summary>
    public override string DefaultValueString(Meta.Interfaces.IDefaultValue defaultValue, ColumnType columnType)
    {
        return defaultValue.Type switch
        {
            DefaultValueType.None => string.Empty,
            DefaultValueType.LiteralString => BaseEngine.SanitizedLiteralValue(defaultValue.LiteralString),
            DefaultValueType.CurrentDate => "CURRENT_DATE",
            DefaultValueType.CurrentTime => "CURRENT_TIME",
            DefaultValueType.CurrentDateTime => "CURRENT_TIMESTAMP",
            DefaultValueType.CurrentDateTimeUtc => "CURRENT_TIMESTAMP",
            DefaultValueType.MinDate => "CAST('01.01.0001 00:00:00' AS TIMESTAMP)",
            DefaultValueType.Guid => string.Empty,
            DefaultValueType.User => "USER",
            _ => defaultValue.LiteralString // Custom
        };
    }

    public override string SqlValue(SimpleDataType dataType, bool notNull, object value)
    {
        // Values that IsDbNull flags return NULL before the type switch, so FormattedLiteral never
        // receives them.
        if (value.IsDbNull())
        {
            return "NULL";
        }

        return dataType.Type switch
        {
            ColumnType.DATE => FormattedLiteral(value),
            _ => base.SqlValue(dataType, notNull, value)
        };
    }

    /// <summary>
    /// The yyyy-MM-dd format takes effect when value implements IFormattable, as DateTime does; any
    /// other object is written with ToString and the format is ignored.
    /// </summary>
    private string FormattedLiteral(object value) => $"'{value:yyyy-MM-dd}'";
}
