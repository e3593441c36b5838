/*
 * Maps column data types for Sybase IQ by first running the inherited Sybase ASA mapping and then
 * overriding its result where IQ needs a different target. The switch tests the original source
 * type, not the type the base mapping returned. Each case therefore rewrites the ColumnType of the
 * base result, and keeps whatever sizes the base set unless the case clears them. All character
 * types become Sybase national types, unbounded text and JSON become NTEXT, and large binaries
 * become BLOB. Source types without a case keep the base result.
 */
namespace Meta.Engines;

public class SybaseIqEngine : SybaseAsaEngine
{
    public SybaseIqEngine() { }
    
    public override EngineType Type => EngineType.SybaseIq;

    public override ColumnDataType SanitizedDataType(
        ColumnDataType dataType,
        DatabaseAttributes? attributes = default)
    {
        // Everything below adjusts this inherited result. The base may already have marked it
        // Unknown, and the check at the end runs again on whatever the cases leave.
        var result = base.SanitizedDataType(dataType, attributes);

        switch (dataType.ColumnType)
        {
            case ColumnType.UI3: result.ColumnType = ColumnType.UI4; result.ClearSizes(); break;
            case ColumnType.I3:
            case ColumnType.YEAR: result.ColumnType = ColumnType.I4; result.ClearSizes(); break;
            case ColumnType.UI1:
            case ColumnType.I2:
            case ColumnType.UI2:
            case ColumnType.I4:
            case ColumnType.UI4:
            case ColumnType.I8:
            case ColumnType.UI8: result.ClearSizes(); break;
            case ColumnType.FLOAT_binprecision: result.ColumnType = ColumnType.FLOAT; break;

            case ColumnType.MONEY_FRAC4:
            case ColumnType.MONEY_FRAC2:
            case ColumnType.SMALLMONEY_mssql:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            // The comparison uses the precision from the base result. Up to 32767 it stays a fixed
            // national type, and anything larger becomes NVARCHAR_MAX_sybase, so CHAR(40000) maps
            // to NVARCHAR_MAX_sybase. A negative precision also passes the <= test and yields
            // NCHAR_sybase.
            case ColumnType.CHAR:
            case ColumnType.NCHAR:
                result.ColumnType = result.Precision <= 32767
                    ? ColumnType.NCHAR_sybase
                    : ColumnType.NVARCHAR_MAX_sybase; break;

            // VARCHAR is widened to a national type as well, so single-byte source text becomes
            // NVARCHAR_sybase up to 32767.
            case ColumnType.VARCHAR:
            case ColumnType.NVARCHAR:
                result.ColumnType = result.Precision <= 32767
                    ? ColumnType.NVARCHAR_sybase
                    : ColumnType.NVARCHAR_MAX_sybase; break;

            case ColumnType.VARCHARMAX_mssql:
            case ColumnType.NVARCHARMAX_mssql:
            case ColumnType.TEXT:
            case ColumnType.CITEXT:
            case ColumnType.XML:
            case ColumnType.HSTORE_pg:
                result.ColumnType = ColumnType.NTEXT;
                break;

            // DATETIME is listed here too, so every date-time variant, with or without a time
            // zone, ends as TIMESTAMP. The inherited precision is kept.
            case ColumnType.DATETIME:
            case ColumnType.DATETIME2_mssql:
            case ColumnType.SMALLDATETIME_mssql:
            case ColumnType.TIMESTAMP_WITH_TZ: result.ColumnType = ColumnType.TIMESTAMP; break;

            case ColumnType.TIMESPAN:
            case ColumnType.INTERVAL:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            // Above 32767, VARBINARY becomes BLOB and the whole method runs again on it. The base
            // mapping is applied to BLOB, and then the BLOB case below clears the sizes.
            case ColumnType.VARBINARY:
                if (result.PrecisionIsLarger(32767))
                {
                    result.ColumnType = ColumnType.BLOB; // BLOB
                    result = SanitizedDataType(result, attributes);
                }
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
                result.ColumnType = ColumnType.BLOB; // BLOB
                result.ClearSizes();
                break;

            case ColumnType.VARBIT:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            case ColumnType.BOOLEAN: result.ColumnType = ColumnType.BIT; break;
            case ColumnType.RAW_ora: result.ColumnType = ColumnType.BINARY; break;

            // HIERARCHYID becomes NVARCHAR(255), and its source default is dropped.
            case ColumnType.HIERARCHYID:
                result.ColumnType = ColumnType.NVARCHAR;
                result.Precision = 255;
                result.DefaultValue = null;
                break;

            case ColumnType.TINYTEXT_mysql:
            case ColumnType.MEDIUMTEXT_mysql:
            case ColumnType.LONGTEXT_mysql:
            case ColumnType.GEOGRAPHY:
            case ColumnType.GEOMETRY:
            case ColumnType.JSON:
            case ColumnType.JSONB:
            case ColumnType.LONG_ora:
                result.ColumnType = ColumnType.NTEXT;
                result.ClearSizes();
                break;

            case ColumnType.ROWID_ora:
            case ColumnType.UROWID_ora:
                result.ColumnType = ColumnType.CHAR;
                result.Precision = 18; // ROWID(10), UROWID(18)
                result.Scale = -1;
                break;

            case ColumnType.CIDR_pg:
            case ColumnType.INET_pg:
            case ColumnType.MACADDR_pg:
                // Network address types become NVARCHAR(50), and ENUM and SET become
                // NVARCHAR(255). Both follow the national-type rule used for all text here.
                result.ColumnType = ColumnType.NVARCHAR;
                result.Precision = 50; // max=43
                break;

            case ColumnType.ENUM:
            case ColumnType.SET_mysql:
                result.ColumnType = ColumnType.NVARCHAR;
                result.Precision = 255;
                break;
        }

        // Any result whose Format is None is reported as ColumnType.Unknown. This also applies to
        // the result returned by each recursive pass.
        if (result.Format == Meta.Model.DataTypeSizeFormat.Unknown)
            result.ColumnType = ColumnType.Unknown;

        return result;
    }
}
