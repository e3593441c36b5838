/*
 * Maps types, literals and defaults for Teradata, an ANSI-based target that always uses encryption
 * and has no schemas. SanitizedDataType rewrites a copy of the source type case by case. Booleans
 * become one-byte integers, unbounded text and documents become VARCHAR(32000), large objects
 * become BLOB, and national character types become plain CHAR or VARCHAR. SqlValue writes binary
 * values as hex literals and timestamps as TIMESTAMP literals, and hands every other type to the
 * ANSI base. ParseDefaultValue reads a default expression into a DefaultValue and recognises the
 * current-timestamp keyword.
 */
using System;
using Util;
using Util.Extensions;

namespace Meta.Engines;

public class TeradataEngine : BaseAnsiEngine
{
    public TeradataEngine() { }

    public override EngineType Type => EngineType.Teradata;
    public override bool AlwaysUsesEncryption => true;
    public override bool SupportsSchemas => false;

    /// <summary>
    /// Single quotes are doubled, so it's becomes it''s. A null value stays null.
    /// </summary>
    public override string? Escape(string? value)
        => value?.Replace("'", "''");

    public override ColumnDataType SanitizedDataType(
        ColumnDataType dataType,
        DatabaseAttributes? attributes = default)
    {
        // The copy uses EngineType.Teradata directly rather than the virtual Type, so a derived
        // engine still gets Teradata formats here.
        var result = new ColumnDataType(EngineType.Teradata).Use(dataType);

        switch (dataType.ColumnType)
        {
            // BIT and BOOLEAN become I1, and their sizes are not cleared.
            case ColumnType.BIT:
            case ColumnType.BOOLEAN: result.ColumnType = ColumnType.I1; break;

            // UI1 widens to I2, and I2 widens to I4. I1 and I4 keep their type but have their
            // sizes cleared.
            case ColumnType.UI1: result.ColumnType = ColumnType.I2; result.ClearSizes(); break;
            case ColumnType.I2: result.ColumnType = ColumnType.I4; result.ClearSizes(); break;

            case ColumnType.UI2:
            case ColumnType.I3:
            case ColumnType.UI3: result.ColumnType = ColumnType.I4; result.ClearSizes(); break;
            case ColumnType.I1:
            case ColumnType.I4: result.ClearSizes(); break;
            case ColumnType.YEAR: result.ColumnType = ColumnType.I4; result.ClearSizes(); break;

            // Four- and eight-byte unsigned integers both become I8 with sizes cleared.
            case ColumnType.UI4:
            case ColumnType.UI8:
                result.ColumnType = ColumnType.I8;
                result.ClearSizes();
                break;
            case ColumnType.I8: result.ClearSizes(); break;

            case ColumnType.MONEY_FRAC4:
            case ColumnType.MONEY_FRAC2:
            case ColumnType.SMALLMONEY_mssql:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            // These three become VARCHAR(255) with their defaults dropped.
            case ColumnType.HIERARCHYID:
            case ColumnType.ENUM:
            case ColumnType.SET_mysql:
                result.ColumnType = ColumnType.VARCHAR;
                result.Precision = 255;
                result.DefaultValue = null;
                break;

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
                result.ColumnType = ColumnType.BLOB;
                result.ClearSizes();
                break;

            case ColumnType.VARBIT: result = ColumnDefaultMapping(dataType, attributes); break;

            // RAW becomes VARBINARY. VARBINARY has no case here, so the recursive pass only
            // repeats the format check, and the source length is kept.
            case ColumnType.RAW_ora:
                result.ColumnType = ColumnType.VARBINARY;
                result = SanitizedDataType(result, attributes);
                break;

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
            case ColumnType.JSON:
            case ColumnType.JSONB:
            case ColumnType.LONG_ora:
            case ColumnType.HSTORE_pg:
                // Every long, spatial and document type gets the same fixed VARCHAR width of
                // 32000, even the unbounded ones.
                result.ColumnType = ColumnType.VARCHAR;
                result.Precision = 32000; // https://teradata-docs.s3.amazonaws.com/doc/source/r_Toffee/common/Toffee_RM-15_June2018_Review/ch11_Regular_Character_Expressions.html#ariaid-title8
                break;

            // GUIDs are stored as 36-character text, the length of the hyphenated textual form.
            case ColumnType.GUID:
                result.ColumnType = ColumnType.VARCHAR;
                result.Precision = 36;
                break;

            // Naive date-time types become TIMESTAMP, and TIMESTAMP_WITH_TZ keeps its type. Both
            // keep the precision they carry.
            case ColumnType.DATETIME:
            case ColumnType.DATETIME2_mssql:
            case ColumnType.TIMESTAMP:
            case ColumnType.SMALLDATETIME_mssql:
                result.ColumnType = ColumnType.TIMESTAMP;
                break;
            case ColumnType.TIMESTAMP_WITH_TZ: result.ColumnType = ColumnType.TIMESTAMP_WITH_TZ; break;

            case ColumnType.TIMESPAN:
            case ColumnType.INTERVAL:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            case ColumnType.ROWID_ora:
            case ColumnType.UROWID_ora:
                result.ColumnType = ColumnType.CHAR;
                result.Precision = 18; // ROWID(10), UROWID(18)
                result.Scale = -1;
                break;

            // Unlike the Synapse mapping, the binary float precision is not converted but cleared.
            case ColumnType.FLOAT_binprecision:
                result.ColumnType = ColumnType.FLOAT;
                result.ClearSizes();
                break;

            // NCHAR becomes CHAR and NVARCHAR becomes VARCHAR, each keeping its length. CHAR,
            // VARCHAR, DECIMAL and other types without a case keep the copy unchanged.
            case ColumnType.NCHAR:
                result.ColumnType = ColumnType.CHAR;
                break;

            case ColumnType.NVARCHAR:
                result.ColumnType = ColumnType.VARCHAR;
                break;

            case ColumnType.CIDR_pg:
            case ColumnType.INET_pg:
            case ColumnType.MACADDR_pg:
                result.ColumnType = ColumnType.VARCHAR;
                result.Precision = 50; // max=43
                break;
        }

        // Any result whose Format is None is reported as ColumnType.Unknown. This also runs at the
        // end of the recursive pass for RAW.
        if (result.Format == Meta.Model.DataTypeSizeFormat.Unknown)
            result.ColumnType = ColumnType.Unknown;

        return result;
    }

    /// <summary>
    /// NULL is written for both null and DBNull, whatever notNull says. BINARY, VARBINARY and BLOB
    /// values are converted with AsBytes and written as hex inside X'…'. TIMESTAMP and
    /// TIMESTAMP_WITH_TZ values go through ToSqlDateTime(7, 1, 9999) inside a TIMESTAMP literal.
    /// Every other type falls back to the base implementation.
    /// </summary>
    public override string SqlValue(SimpleDataType dataType, bool notNull, object? value)
        => value == null || value is DBNull
            ? "NULL"
            : dataType.Type switch
            {
                ColumnType.BINARY or
                ColumnType.VARBINARY or
                ColumnType.BLOB
                    => $"X'{value.AsBytes().AsBytesHexString()}'",

                ColumnType.TIMESTAMP or
                ColumnType.TIMESTAMP_WITH_TZ
                    => $"TIMESTAMP '{value.ToSqlDateTime(7, 1, 9999)}'",

                _ => base.SqlValue(dataType, notNull, value),
            };

    /// <summary>
    /// An empty, whitespace-only or NULL value (in any case) returns a fresh DefaultValue with
    /// nothing set. Text that starts with V_DEFAULT_TIMESTAMP, ignoring case, is marked
    /// CurrentDateTime and keeps no literal. Anything else is trimmed, stripped of wrapping
    /// brackets and trimmed again, so spaces on both sides of the brackets are removed.
    /// </summary>
    public override DefaultValue ParseDefaultValue(string? value, ColumnType columnType)
    {
        var defaultValue = new DefaultValue(this);

        if (string.IsNullOrWhiteSpace(value) || value.StrEqI("NULL"))
            return defaultValue;

        if (value.StartsWith(Variables.V_DEFAULT_TIMESTAMP, StringComparison.OrdinalIgnoreCase))
            defaultValue.Type = DefaultValueType.CurrentDateTime;
        else
            defaultValue.LiteralString = value.Trim().TrimWrappingBrackets().Trim();

        return defaultValue;
    }
}
