/*
 * Describes this target engine's quoting, backslash escaping and name length, and converts column
 * types and default values into its forms. SanitizedDataType rewrites a new type bound to this
 * engine per source type, sending interval and money types to the base ColumnDefaultMapping, and
 * marks anything left without a column format as Unknown. DefaultValueString, required by
 * IUnderstandsDefaultValue, turns each kind of default into the keyword text this engine uses, and
 * leaves GUID defaults empty.
 */
using System;
using Meta.Interfaces;

namespace Meta.Engines;

public class InformixEngine : BaseEngine, IUnderstandsDefaultValue
{
    public override bool SupportsSchemas => false;
    public override char ClosingDelimiter => '\"';
    public override char OpeningDelimiter => '\"';
    /// <summary>
    /// Runs the base escaping first and then doubles every backslash, so a\b becomes a\\b; a null
    /// from the base stays null through the ?. call.
    /// </summary>
    public override string Escape(string? value) => base.Escape(value)?.Replace("\\", "\\\\");

    public override EngineType Type => EngineType.Informix;

    public override int MaxIdentifierLength => 64;


    public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
    {
        // Start by copying the incoming dataType into a new ColumnDataType instance
        var r = new ColumnDataType(Type).Use(dataType);

        switch (dataType.ColumnType)
        {
            case ColumnType.BIT:
                r.ColumnType = ColumnType.BOOLEAN;
                break;
            case ColumnType.UI1:
            case ColumnType.I1:
                r.ColumnType = ColumnType.I2;
                r.ClearSizes();
                break;
            case ColumnType.I2:
            case ColumnType.I4:
            // Signed 2-, 4- and 8-byte integers keep their type and only lose their size values.
            case ColumnType.I8:
                r.ClearSizes();
                break;
            case ColumnType.UI2:
            case ColumnType.I3:
            case ColumnType.UI3:
                r.ColumnType = ColumnType.I4;
                r.ClearSizes();
                break;
            case ColumnType.UI4:
            case ColumnType.UI8:
                // UI4 moves up to I8 because values above 2147483647 do not fit a signed 4-byte
                // integer; UI8 shares the same target.
                r.ColumnType = ColumnType.I8;
                r.ClearSizes();
                break;
            case ColumnType.CHAR:
            case ColumnType.NCHAR:
                // Caps fixed-length strings at 32767 without changing the type: CHAR(40000)
                // becomes CHAR(32767), while CHAR(10) is unchanged.
                r.Precision = Math.Min(32767, r.Precision);
                break;
            case ColumnType.TIME:
            case ColumnType.DATETIME2_mssql:
            case ColumnType.TIMESTAMP:
            case ColumnType.SMALLDATETIME_mssql:
            case ColumnType.TIMESTAMP_WITH_TZ:
                r.ColumnType = ColumnType.DATETIME;
                break;
            case ColumnType.TIMESPAN:
            case ColumnType.INTERVAL:
                // Replaces r entirely with the base mapping built from the source dataType.
                r = ColumnDefaultMapping(dataType, attributes);
                break;
            case ColumnType.VARCHAR:
                // Example: VARCHAR(255) stays VARCHAR and VARCHAR(256) becomes TEXT; NVARCHAR over
                // 255 also becomes plain TEXT, not a Unicode text type.
                r.ColumnType = r.Precision <= 255 ? ColumnType.VARCHAR : ColumnType.TEXT;
                break;
            case ColumnType.NVARCHAR:
                r.ColumnType = r.Precision <= 255 ? ColumnType.NVARCHAR : ColumnType.TEXT;
                break;
            case ColumnType.GUID:
                r.ColumnType = ColumnType.CHAR;
                r.Precision = 38;
                // GUIDs become 38-character text and their source default is dropped;
                // DefaultValueString likewise writes nothing for a Guid default.
                r.DefaultValue = null;
                break;
            case ColumnType.MONEY_FRAC4:
            case ColumnType.MONEY_FRAC2:
            // Money types take the base mapping built from the source dataType, replacing
            // everything on r.
            case ColumnType.SMALLMONEY_mssql:
                // MONEY/SMALLMONEY → map to a default
                r = ColumnDefaultMapping(dataType, attributes);
                break;
            // cap DECIMAL precision at 32
            case ColumnType.DECIMAL:
                // Example: DECIMAL(38,10) becomes DECIMAL(32,10), and DECIMAL(12,2) passes
                // unchanged.
                r.Precision = Math.Min(32, r.Precision);
                break;
            case ColumnType.HIERARCHYID:
                r.ColumnType = ColumnType.VARCHAR;
                r.Precision = 255;
                r.DefaultValue = null;
                break;
            // Everything “too-large” goes to TEXT:
            case ColumnType.VARCHARMAX_mssql:
            case ColumnType.NVARCHARMAX_mssql:
            case ColumnType.TEXT:
            case ColumnType.TINYTEXT_mysql:
            case ColumnType.MEDIUMTEXT_mysql:
            case ColumnType.LONGTEXT_mysql:
            case ColumnType.NTEXT:
            case ColumnType.CITEXT:
            case ColumnType.GEOGRAPHY:
            case ColumnType.GEOMETRY:
            case ColumnType.XML:
            case ColumnType.LONG_ora:
            case ColumnType.HSTORE_pg:
                r.ColumnType = ColumnType.TEXT;
                r.ClearSizes();
                break;
            // all BLOB-ish things:
            case ColumnType.VARBIT:
            case ColumnType.BINARY:
            case ColumnType.VARBINARY:
            case ColumnType.VARBINARYMAX_mssql:
            case ColumnType.IMAGE_mssql:
            case ColumnType.BLOB:
            case ColumnType.TINYBLOB_mysql:
            case ColumnType.MEDIUMBLOB_mysql:
            case ColumnType.LONGBLOB_mysql:
            case ColumnType.TIMESTAMP_BIN:
            case ColumnType.RAW_ora:
            case ColumnType.LONG_RAW_ora:
            case ColumnType.OID_pg:
            case ColumnType.UserDefinedType: // Oracle user defined
                r.ColumnType = ColumnType.BLOB;
                r.ClearSizes();
                break;

            // MySQL YEAR → ints in Informix (4-digit year fits INT4)
            case ColumnType.YEAR:
                r.ColumnType = ColumnType.I4;
                r.ClearSizes();
                break;
            case ColumnType.FLOAT_binprecision:
                r.ColumnType = ColumnType.FLOAT;
                break;

            // Oracle ROWID/UROWID → CHAR(18)
            case ColumnType.ROWID_ora:
            case ColumnType.UROWID_ora:
                r.ColumnType = ColumnType.CHAR;
                r.Precision = 18;
                r.Scale = -1;
                break;

            // pg CIDR/INET → VARCHAR(50)
            case ColumnType.CIDR_pg:
            case ColumnType.INET_pg:
                r.ColumnType = ColumnType.VARCHAR;
                r.Precision = 50;
                break;

            case ColumnType.MACADDR_pg:
                r.ColumnType = ColumnType.VARCHAR;
                r.Precision = 50;
                break;

            // MySQL ENUM/SET → VARCHAR
            case ColumnType.ENUM:
            case ColumnType.SET_mysql:
                r.ColumnType = ColumnType.VARCHAR;
                r.Precision = 255;
                break;

            // Interval ranges are not mapped
            case ColumnType.INTERVAL_YEAR_MONTH:
            case ColumnType.INTERVAL_DAY_SECOND:
                r.ColumnType = ColumnType.Unknown;
                break;
        }

        // If the pass-through produced a ColumnFormat of None, force Unknown, otherwise ExportType may become None
        if (r.Format == Meta.Model.DataTypeSizeFormat.Unknown)
        {
            r.ColumnType = ColumnType.Unknown;
        }

        return r;
    }

    /// <summary>
    /// Returns the default text for each kind of default. Current date and time use TODAY or
    /// CURRENT with an explicit field range, and UTC timestamps get the same text as local ones.
    /// Literals go through SanitizedLiteralValue, and any other kind, including MinDate, returns
    /// its LiteralString as it is.
    /// </summary>
    public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
    {
        return defaultValue.Type switch
        {
            DefaultValueType.None => string.Empty,
            DefaultValueType.LiteralString => BaseEngine.SanitizedLiteralValue(defaultValue.LiteralString),
            DefaultValueType.CurrentDate => "TODAY",
            DefaultValueType.CurrentTime => "CURRENT HOUR TO SECOND",
            DefaultValueType.CurrentDateTime => "CURRENT YEAR TO SECOND",
            DefaultValueType.CurrentDateTimeUtc => "CURRENT YEAR TO SECOND",
            DefaultValueType.Guid => string.Empty,
            DefaultValueType.User => "USER",
            _ => defaultValue.LiteralString // Custom
        };
    }
}
