/*
 * Maps columns, defaults and literals for SQL Anywhere targets, building on the shared Sybase
 * engine. SanitizedDataType builds its result fresh from the input and keeps the unsigned integer
 * types, which SQL Anywhere supports. Character and binary lengths above 32767 switch to the long
 * TEXT, NTEXT or BLOB types and pass through the method again. ParseDefaultValue unwraps a default
 * that was stored behind a comment and then classifies the special values for the current date,
 * time, GUID and user. SqlValue writes binaries as hex and passes everything else to the base
 * engine.
 */
using Meta.Interfaces;
using Meta.Extensions;
using Util;
using Util.Extensions;

namespace Meta.Engines;
using static ColumnType;

public class SybaseAsaEngine : BaseSybaseEngine
{
    public SybaseAsaEngine() : base() { }

    public override EngineType Type => EngineType.SybaseAsa;
    public override bool SupportsSchemas => true;
    public override bool CanReadViewsAsTables => true;

    public override string StatementDelimiter => null;

    public override ColumnDataType SanitizedDataType( ColumnDataType dataType,
                                                      DatabaseAttributes attributes = null)
    {
        // The result is filled from the input through Use, without the base mapping, so any type
        // not listed below keeps the input's type and sizes.
        var result = new ColumnDataType(Type).Use(dataType);

        switch (dataType.ColumnType)
        {
            // integral types
            case BOOLEAN:
                // BOOLEAN becomes BIT, and any precision from the input is left as it is.
                result.ColumnType = BIT;
                break;
            case YEAR:
                result.ColumnType = I4;
                result.ClearSizes();
                break;
            // Three-byte integers have no exact type here, so I3 widens to I4 and UI3 to the
            // unsigned UI4.
            case I3:
                result.ColumnType = I4;
                result.ClearSizes();
                break;
            case UI3:
                result.ColumnType = UI4;
                result.ClearSizes();
                break;
            case I1:
                // The signed one-byte type widens to I2 so negative values still fit.
                result.ColumnType = I2;
                result.ClearSizes();
                break;

            case UI1:
            case I2:
            case UI2:
            case I4:
            case UI4:
            case I8:
            case UI8:
                result.ClearSizes();
                break;

            // decimal types
            case FLOAT_binprecision:
                // The type changes to FLOAT, but the binary precision is kept without conversion.
                result.ColumnType = FLOAT;
                break;

            // character types
            case CHAR:
            case VARCHAR:
            case NCHAR:
            case NVARCHAR:
                // https://infocenter.sybase.com/help/index.jsp?topic=/com.sybase.infocenter.dc30191.1501/doc/html/gsk1389299634076.html
                if (result.PrecisionIsLarger(32767)) // result>=0 covers negative precision
                {
                    // N-types become NTEXT and the others TEXT; the second pass then clears sizes,
                    // so VARCHAR(40000) ends up as TEXT with no length.
                    result.ColumnType = result.ColumnType.IsTextMultiByte() ? NTEXT : TEXT;
                    result = SanitizedDataType(result, attributes);
                }
                break;

            case BINARY:
            case RAW_ora:
                // Oracle RAW maps onto BINARY and keeps its declared length.
                result.ColumnType = BINARY;
                break;

            case VARBINARY:
                if (result.PrecisionIsLarger(32767)) // result>=0 covers negative precision
                {
                    // VARBINARY over 32767 becomes BLOB, and the second pass through the BLOB case
                    // clears its sizes.
                    result.ColumnType = BLOB;
                    result = SanitizedDataType(result, attributes);
                }
                break;

            // BLOBs
            case VARBINARYMAX_mssql:
            case IMAGE_mssql:
            case BLOB:
            case TINYBLOB_mysql:
            case MEDIUMBLOB_mysql:
            case LONGBLOB_mysql:
            case TIMESTAMP_BIN:
            case LONG_RAW_ora:
            case OID_pg:
            case UserDefinedType:
                // Large and opaque binary types, binary timestamps included, become BLOB without
                // sizes.
                result.ColumnType = BLOB;
                result.ClearSizes();
                break;

            case VARBIT:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            case MONEY_FRAC4:
            case MONEY_FRAC2:
            case SMALLMONEY_mssql:
                // All money types take the engine's default mapping in full, which replaces the
                // result built above.
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            case HIERARCHYID:
                result.ColumnType = VARCHAR;
                result.Precision = 255;
                // The default is dropped, so a default value from the source column is not carried
                // over to the VARCHAR column.
                result.DefaultValue = null;
                break;

            // LONG string types
            case VARCHARMAX_mssql:
            case TEXT:
            case TINYTEXT_mysql:
            case MEDIUMTEXT_mysql:
            case LONGTEXT_mysql:
            case CITEXT:
            case GEOGRAPHY:
            case GEOMETRY:
            case LONG_ora:
            case HSTORE_pg:
                // Unbounded, case-insensitive, spatial and key-value text becomes TEXT without
                // sizes.
                result.ColumnType = TEXT;
                result.ClearSizes();
                break;

            case NVARCHARMAX_mssql:
            case JSON:
            case JSONB:
                // Unicode long text and JSON become NTEXT.
                result.ColumnType = NTEXT;
                result.ClearSizes();
                break;

            // https://infocenter.sybase.com/help/topic/com.sybase.dc38151_1600/html/iqdata/X8510862.htm
            case DATETIME2_mssql:
            case SMALLDATETIME_mssql:
                result.ColumnType = DATETIME;
                break;

            case TIMESTAMP_WITH_TZ:
                // The time zone part is not kept; the column becomes a plain TIMESTAMP.
                result.ColumnType = TIMESTAMP;
                break;

            case TIMESPAN:
            case INTERVAL:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            // special types
            case ROWID_ora:
            case UROWID_ora:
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

            // enumerateds
            case ENUM:
            case SET_mysql:
                result.ColumnType = VARCHAR;
                result.Precision = 255;
                break;
        }

        // fallback
        if (result.Format == Meta.Model.DataTypeSizeFormat.Unknown)
        {
            result.ColumnType = Unknown;
        }
        return result;
    }

    public override DefaultValue ParseDefaultValue(string value, ColumnType columnType)
    {
        var result = new DefaultValue(this);

        if (string.IsNullOrWhiteSpace(value) || value.StrEqI(NullStr)) return result;

        var lines = value.Split('\n');

        if (value.StartsWith("/*") && lines.Length >= 2 && lines[1].StartsWith("*/"))
        {
            // default comment of only non-literal default
            value = lines[1][3..].Trim();
        }

        // Checked again because unwrapping the comment can leave an empty value.
        if (string.IsNullOrWhiteSpace(value) || value.StrEqI(NullStr)) return result;

        // The literal is kept as read; the checks below only set the Type.
        result.LiteralString = value;

        // These are separate ifs rather than else-ifs, but no value is in more than one list, so
        // at most one Type is set.
        if (value.StrEqAnyI("CURRENT DATE"))
        {
            result.Type = DefaultValueType.CurrentDate;
        }
        if (value.StrEqAnyI("CURRENT TIME"))
        {
            result.Type = DefaultValueType.CurrentTime;
        }
        if (value.StrEqAnyI("now()", "current timestamp", "GETDATE()"))
        {
            result.Type = DefaultValueType.CurrentDateTime;
        }
        if (value.StrEqAnyI("SYSDATE()", "CURRENT UTC TIMESTAMP"))
        {
            result.Type = DefaultValueType.CurrentDateTimeUtc;
        }
        if (value.StrEqAnyI("newid()"))
        {
            result.Type = DefaultValueType.Guid;
        }
        if (value.StrEqAnyI("CURRENT USER", "USER_NAME()"))
        {
            result.Type = DefaultValueType.User;
        }

        return result;
    }

    public override string SqlValue(SimpleDataType dataType, bool notNull, object value)
    {
        // DB nulls give the NULL keyword directly, without calling the base class.
        if (value.IsDbNull()) return NullStr;

        string result;
        switch (dataType.Type)
        {
            case BINARY:
            case VARBINARY:
            case BLOB:
                // Binary values are written as an unquoted 0x hex literal.
                result = $"0x{Util.Helper.AsBytes(value).AsBytesHexString()}";
                break;
            default:
                result = base.SqlValue(dataType, notNull, value);
                break;
        }
        return result;
    }
}
