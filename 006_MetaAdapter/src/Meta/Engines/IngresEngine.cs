/*
 * Describes this target engine's quoting and name length, strips hyphens from identifiers,
 * converts column types and parses source default expressions. SanitizedDataType rewrites a new
 * type bound to this engine per source type. It re-enters itself when an oversized character
 * column has first been turned into TEXT or NTEXT, and delegates interval, money and VARBIT types
 * to the base ColumnDefaultMapping. ParseDefaultValue reduces a default expression to a
 * DefaultValue, returning an empty one for blank, NULL and sequence defaults.
 */
using System;
using Util;

namespace Meta.Engines;

public class IngresEngine : BaseEngine
{
    public override int MaxIdentifierLength => 36;
    public override char OpeningDelimiter => '\"';
    public override char ClosingDelimiter => '\"';

    public override EngineType Type => EngineType.Ingres;

    public override bool SupportsSchemas => true;

    // Remove any hyphen/dash from identifiers
    protected override string? SanitizedIdentifierText(string? name, MetadataObjectType? metaType = null)
    {
        // Example: order-line becomes orderline; only '-' is removed, every other character passes
        // through, and metaType is not used.
        return name.Replace("-", string.Empty);
    }

    public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
    {
        var r = new ColumnDataType(Type).Use(dataType);

        switch (dataType.ColumnType)
        {
            // Boolean & small ints
            case ColumnType.BIT:
                // BIT becomes BOOLEAN with its precision set explicitly to 1.
                r.ColumnType = ColumnType.BOOLEAN;
                r.Precision = 1;
                break;
            // Only the unsigned byte is widened to I2; signed I1 keeps its type in the next case.
            case ColumnType.UI1:
                r.ColumnType = ColumnType.I2;
                r.ClearSizes();
                break;
            case ColumnType.I1:
            case ColumnType.I2:
            case ColumnType.I4:
            case ColumnType.I8:
                r.ClearSizes();
                break;
            // 16/24-bit unsigned → I4
            case ColumnType.UI2:
            case ColumnType.I3:
            case ColumnType.UI3:
            case ColumnType.YEAR: // Treat MySQL YEAR as I4
                r.ColumnType = ColumnType.I4;
                r.ClearSizes();
                break;

            // 32/64-bit unsigned → I8
            case ColumnType.UI4:
            case ColumnType.UI8:
                // UI4 needs I8 because values above 2147483647 do not fit a signed 4-byte integer;
                // UI8 shares that target.
                r.ColumnType = ColumnType.I8;
                r.ClearSizes();
                break;
            // cap DECIMAL at 38
            case ColumnType.DECIMAL:
                // Example: DECIMAL(50,10) becomes DECIMAL(38,10), while smaller precisions pass
                // unchanged.
                r.Precision = Math.Min(r.Precision, 38);
                break;
            // Character types : small vs. large
            case ColumnType.CHAR:
            case ColumnType.VARCHAR:
                // Example: VARCHAR(40000) becomes TEXT, and the recursive call reaches the TEXT
                // case, which clears the sizes; shorter columns keep their type and length.
                if (r.PrecisionIsLarger(32000))
                {
                    r.ColumnType = ColumnType.TEXT;
                    r = SanitizedDataType(r, attributes);
                }

                break;

            case ColumnType.NCHAR:
            case ColumnType.NVARCHAR:
                // Unicode columns switch at 16000, half the single-byte limit, and the recursion
                // sends them through the NTEXT case, which clears their sizes.
                if (r.PrecisionIsLarger(16000))
                {
                    r.ColumnType = ColumnType.NTEXT;
                    r = SanitizedDataType(r, attributes);
                }

                break;
            case ColumnType.NVARCHARMAX_mssql:
            case ColumnType.NTEXT:
            case ColumnType.JSON:
            case ColumnType.JSONB:
                r.ColumnType = ColumnType.NTEXT;
                r.ClearSizes();
                break;
            // Binary : always VARBINARY
            case ColumnType.VARBINARY:
            case ColumnType.RAW_ora:
                // RAW becomes VARBINARY with its sizes left as they came, so a 16-byte RAW keeps
                // its length of 16.
                r.ColumnType = ColumnType.VARBINARY;
                break;

            // DateTime
            case ColumnType.DATETIME:
            case ColumnType.DATETIME2_mssql:
            case ColumnType.SMALLDATETIME_mssql:
                r.ColumnType = ColumnType.DATETIME;
                break;
            case ColumnType.TIMESPAN:
            case ColumnType.INTERVAL:
                // Replaces r entirely with the base mapping built from the source dataType.
                r = ColumnDefaultMapping(dataType, attributes);
                break;
            // Map all of the “huge BLOB” types to BLOB:
            case ColumnType.VARBINARYMAX_mssql:
            case ColumnType.IMAGE_mssql:
            case ColumnType.TINYBLOB_mysql:
            case ColumnType.MEDIUMBLOB_mysql:
            case ColumnType.LONGBLOB_mysql:
            case ColumnType.TIMESTAMP_BIN:
            case ColumnType.LONG_RAW_ora:
            case ColumnType.OID_pg:
            case ColumnType.UserDefinedType:
                r.ColumnType = ColumnType.BLOB;
                break;

            // Map all of the “huge text” types to TEXT, except for Unicode’s NTEXT
            case ColumnType.VARCHARMAX_mssql:
            case ColumnType.TEXT:
            case ColumnType.TINYTEXT_mysql:
            case ColumnType.MEDIUMTEXT_mysql:
            case ColumnType.LONGTEXT_mysql:
            case ColumnType.CITEXT:
            case ColumnType.XML:
            case ColumnType.LONG_ora:
            case ColumnType.HSTORE_pg:
                r.ColumnType = ColumnType.TEXT;
                r.ClearSizes();
                break;
            // floats / doubles
            case ColumnType.FLOAT_binprecision:
                r.ColumnType = ColumnType.FLOAT;
                break;
            // MONEY → default mapping
            case ColumnType.MONEY_FRAC4:
            case ColumnType.MONEY_FRAC2:
            case ColumnType.SMALLMONEY_mssql:
                r = ColumnDefaultMapping(dataType, attributes);
                break;

            // Oracle ROWID/UROWID → CHAR(18)
            case ColumnType.ROWID_ora:
            case ColumnType.UROWID_ora:
                r.ColumnType = ColumnType.CHAR;
                r.Precision = 18;
                r.Scale = -1;
                break;

            // PostgreSQL CIDR/INET/MACADDR → VARCHAR(50)
            case ColumnType.CIDR_pg:
            case ColumnType.INET_pg:
            case ColumnType.MACADDR_pg:
                r.ColumnType = ColumnType.VARCHAR;
                r.Precision = 50;
                break;

            // GUID → BINARY(16)
            case ColumnType.GUID:
                // GUIDs are held as 16 raw bytes rather than as text.
                r.ColumnType = ColumnType.BINARY;
                r.Precision = 16;
                break;

            // HIERARCHYID (SQL Server) → store as string, never as mssql-only type
            // ENUM/SET (MySQL) → store as VARCHAR
            case ColumnType.HIERARCHYID:
            case ColumnType.ENUM:
            case ColumnType.SET_mysql:
                r.ColumnType = ColumnType.VARCHAR;
                r.Precision = 255;
                break;
            case ColumnType.VARBIT:
                // VARBIT takes the base mapping from the source dataType, replacing r.
                r = ColumnDefaultMapping(dataType, attributes);
                break;
        }

        if (r.Format == Meta.Model.DataTypeSizeFormat.Unknown)
        {
            r.ColumnType = ColumnType.Unknown;
        }

        return r;
    }

    /// <summary>
    /// A NULL wrapped in brackets fails the first check and is caught by the second, once the outer
    /// spaces and brackets are trimmed; a blank value or a plain NULL returns the new, empty
    /// DefaultValue straight away.
    /// </summary>
    public override DefaultValue ParseDefaultValue(string value, ColumnType columnType)
    {
        var ret = new DefaultValue(this);
        if (string.IsNullOrWhiteSpace(value) || value.StrEqI("null"))
        {
            return ret;
        }

        value = value.Trim().TrimWrappingBrackets().Trim(); // Need to parse spaces after parentheses, and then again

        if (string.IsNullOrWhiteSpace(value) || value.StrEqI("null"))
        {
            return ret;
        }

        if (value.StartsWith("NEXT VALUE", StringComparison.OrdinalIgnoreCase))
        {
            // A NEXT VALUE sequence expression returns the cleared result instead of being stored
            // as a literal.
            ret.Clear();
            return ret;
        }

        // Any other text, including keywords such as CURRENT_TIMESTAMP, is kept as a literal
        // string with no keyword detection and no change to Type.
        ret.LiteralString = value;
        return ret;
    }

}
