/*
 * Maps source column types to types Advantage accepts, with double-quote delimiters, 36-character
 * identifiers and no schemas; value rendering and default parsing come from BaseEngine.
 * SanitizedDataType builds a new ColumnDataType for this engine from the source and rewrites its
 * type and sizes in one switch. Money and interval types go to ColumnDefaultMapping. The method
 * then forces ColumnType.Unknown whenever the result's Format is unknown, and source types with no
 * case keep their type and sizes.
 */
using System;
using Meta.Extensions;
using Meta.Interfaces;

namespace Meta.Engines;

public class AdvantageEngine: BaseEngine
{
    public AdvantageEngine() { }
    
    public override int    MaxIdentifierLength => 36;
    public override char   OpeningDelimiter    => '"';
    public override char   ClosingDelimiter    => '"';
    public override EngineType Type                => EngineType.Advantage;
    public override bool SupportsSchemas => false;

    public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
    {
        var o = new ColumnDataType(Type).Use(dataType);
        switch (dataType.ColumnType)
        {
            // Small integer and boolean types all collapse to I2 with precision 2 and scale 0, so
            // a BOOLEAN source is stored as an integer.
            case ColumnType.UI1:
            case ColumnType.I1:
            case ColumnType.I2:
            case ColumnType.BIT:
            case ColumnType.BOOLEAN:
                o.ColumnType = ColumnType.I2;
                o.Precision  = 2;
                o.Scale      = 0;
                break;

            // Medium integers and YEAR become I4 with precision 4 and scale 0.
            case ColumnType.UI2:
            case ColumnType.I3:
            case ColumnType.UI3:
            case ColumnType.I4:
            case ColumnType.YEAR:
                o.ColumnType = ColumnType.I4;
                o.Precision  = 4;
                o.Scale      = 0;
                break;
            // UI4, I8 and UI8 become DOUBLE, not an integer type; precision and scale stay as
            // copied from the source.
            case ColumnType.UI4:
            case ColumnType.I8:
            case ColumnType.UI8:
                o.ColumnType = ColumnType.DOUBLE;
                break;
            case ColumnType.BINARY:
            case ColumnType.VARBINARYMAX_mssql:
            case ColumnType.IMAGE_mssql:
            case ColumnType.TINYBLOB_mysql:
            case ColumnType.MEDIUMBLOB_mysql:
            case ColumnType.LONGBLOB_mysql:
            case ColumnType.TIMESTAMP_BIN:
            case ColumnType.RAW_ora:
            case ColumnType.LONG_RAW_ora:
            case ColumnType.OID_pg:
            case ColumnType.UserDefinedType:
                // Binary and user-defined types get no target type: Unknown, with precision and
                // scale -1.
                o.ColumnType = ColumnType.Unknown;
                o.Precision  = -1;
                o.Scale      = -1;
                break;

            case ColumnType.CHAR:
            case ColumnType.VARCHAR:
            case ColumnType.NCHAR:
            case ColumnType.NVARCHAR:
                o.ColumnType = ColumnType.VARCHAR;
                // Fixed and national strings all become VARCHAR capped at 254, so NVARCHAR(4000)
                // becomes VARCHAR(254) and CHAR(10) becomes VARCHAR(10); NCHAR and NVARCHAR lose
                // their multi-byte form.
                o.Precision  = Math.Min(dataType.Precision, 254);
                o.Scale      = 0;
                break;
            case ColumnType.GUID:
                o.ColumnType   = ColumnType.VARCHAR;
                o.Precision    = 36;
                o.Scale        = 0;
                // A GUID is stored as 36-character text, and its default value is dropped.
                o.DefaultValue = null;
                break;
            // Money and interval types take whatever ColumnDefaultMapping returns for the source
            // type.
            case ColumnType.MONEY_FRAC4:
            case ColumnType.MONEY_FRAC2:
            case ColumnType.SMALLMONEY_mssql:
                o            = ColumnDefaultMapping(dataType, attributes);
                break;
            case ColumnType.DATETIME:
            case ColumnType.DATETIME2_mssql:
            case ColumnType.TIMESTAMP:
            case ColumnType.SMALLDATETIME_mssql:
            case ColumnType.TIMESTAMP_WITH_TZ:
                // All date-time variants, including TIMESTAMP_WITH_TZ, become TIMESTAMP with
                // precision 8.
                o.ColumnType = ColumnType.TIMESTAMP;
                o.Precision  = 8;
                o.Scale      = 0;
                break;
            case ColumnType.DATE:
                o.ColumnType = ColumnType.DATE;
                o.Precision  = 8;
                o.Scale      = 0;
                break;
            case ColumnType.TIMESPAN:
            case ColumnType.INTERVAL:
                o            = ColumnDefaultMapping(dataType, attributes);
                break;
            case ColumnType.HIERARCHYID:
                o.ColumnType = ColumnType.VARCHAR;
                o.Precision  = 254;
                o.Scale      = 0;
                break;
            case ColumnType.GEOGRAPHY:
            case ColumnType.GEOMETRY:
                // Spatial and long text types become TEXT with precision 4; the national ones
                // below become NTEXT in the same way.
                o.ColumnType = ColumnType.TEXT;
                o.Precision  = 4;
                o.Scale      = 0;
                break;
            case ColumnType.VARCHARMAX_mssql:
            case ColumnType.TEXT:
            case ColumnType.TINYTEXT_mysql:
            case ColumnType.MEDIUMTEXT_mysql:
            case ColumnType.LONGTEXT_mysql:
            case ColumnType.CITEXT:
            case ColumnType.XML:
            case ColumnType.LONG_ora:
            case ColumnType.HSTORE_pg:
                o.ColumnType = ColumnType.TEXT;
                o.Precision  = 4;
                o.Scale      = 0;
                break;
            case ColumnType.NVARCHARMAX_mssql:
            case ColumnType.NTEXT:
            case ColumnType.JSON:
            case ColumnType.JSONB:
                o.ColumnType = ColumnType.NTEXT;
                o.Precision  = 4;
                o.Scale      = 0;
                break;
            case ColumnType.FLOAT:
            case ColumnType.FLOAT_binprecision:
            case ColumnType.DOUBLE:
                // Every float variant becomes DOUBLE with precision 8 and scale -1, so the source
                // precision is not kept.
                o.ColumnType = ColumnType.DOUBLE;
                o.Precision  = 8;
                o.Scale      = -1;
                break;
            case ColumnType.ROWID_ora:
            case ColumnType.UROWID_ora:
                o.ColumnType = ColumnType.VARCHAR;
                o.Precision  = 18;
                o.Scale      = 0;
                break;
            case ColumnType.CIDR_pg:
            case ColumnType.INET_pg:
            case ColumnType.MACADDR_pg:
                // Network address types become VARCHAR(50) and ENUM/SET become VARCHAR(255); these
                // cases leave the scale as copied from the source.
                o.ColumnType = ColumnType.VARCHAR;
                o.Precision  = 50;
                break;
            case ColumnType.ENUM:
            case ColumnType.SET_mysql:
                o.ColumnType = ColumnType.VARCHAR;
                o.Precision  = 255;
                break;
        }

        if (o.Format == Meta.Model.DataTypeSizeFormat.Unknown)
            o.ColumnType = ColumnType.Unknown;
        return o;
    }
}
