/*
 * Maps source column types onto the few kinds a spreadsheet column can hold, and publishes the
 * sheet limits. SanitizedDataType folds every numeric type into DOUBLE, textual and structured
 * types into TEXT, binary types into BLOB and timestamp forms into DATETIME. It marks a result
 * whose Format is Unknown as ColumnType.Unknown. Schemas are unsupported and CanCreateTables is
 * false.
 */
using Meta.Extensions;

namespace Meta.Engines;

public class ExcelEngine : BaseEngine
{
    public ExcelEngine(){}
    public override EngineType Type => EngineType.Excel;
    public override bool SupportsSchemas => false;
    public override bool CanCreateTables => false;
    public override char ClosingDelimiter => '"';
    public override char OpeningDelimiter => '"';
    public override int MaxIdentifierLength => 255;

    /// <summary>
    /// Row limits per file format: 1048576 for Xlsx, and 65536 for Xls and for any other
    /// ExcelVersion.
    /// </summary>
    public static int MaxRowCount(ExcelVersion version) => version switch
    {
        ExcelVersion.Xlsx => 1048576,
        ExcelVersion.Xls => 65536,
        _ => 65536
    };

    /// <summary>
    /// The cell length limit is fixed at 32767 and, unlike MaxRowCount, does not depend on an
    /// ExcelVersion.
    /// </summary>
    public static int MaxCellLength()
    {
    	return 32767;
    }

    public override string Escape(string value) => base.Escape(value)?.Replace("\"", "\"\"");

    public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
    {
        ColumnDataType d = new ColumnDataType(Type).Use(dataType);
        switch (dataType.ColumnType)
        {
            case ColumnType.BIT:
                d.ColumnType = ColumnType.BOOLEAN;
                d.ClearSizes();
                break;
            // The three stacked case labels share one section, so integers, floats, decimals and
            // money all become DOUBLE; their sizes are not cleared and stay as Use carried them.
            case ColumnType.UI1 or ColumnType.I1 or ColumnType.I2 or ColumnType.UI2 or ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.UI4 or ColumnType.I8 or ColumnType.UI8 or ColumnType.YEAR: 
            case ColumnType.FLOAT or ColumnType.FLOAT_binprecision or ColumnType.DECIMAL: 
            case ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql:
                d.ColumnType = ColumnType.DOUBLE;
                break;
            case ColumnType.CHAR or ColumnType.VARCHAR or ColumnType.VARCHARMAX_mssql or ColumnType.NCHAR or ColumnType.NVARCHAR or ColumnType.NVARCHARMAX_mssql
                or ColumnType.TEXT or ColumnType.TINYTEXT_mysql or ColumnType.MEDIUMTEXT_mysql or ColumnType.LONGTEXT_mysql or ColumnType.NTEXT or ColumnType.CITEXT
                or ColumnType.GUID or ColumnType.HIERARCHYID or ColumnType.GEOGRAPHY or ColumnType.GEOMETRY
                or ColumnType.XML or ColumnType.JSON or ColumnType.JSONB
                or ColumnType.ENUM or ColumnType.SET_mysql or ColumnType.LONG_ora
                or ColumnType.CIDR_pg or ColumnType.INET_pg or ColumnType.MACADDR_pg or ColumnType.HSTORE_pg:
                d.ColumnType = ColumnType.TEXT;
                d.ClearSizes();
                break;
            case ColumnType.VARBIT or ColumnType.BINARY or ColumnType.VARBINARY or ColumnType.VARBINARYMAX_mssql or ColumnType.IMAGE_mssql or ColumnType.BLOB or ColumnType.TINYBLOB_mysql
                or ColumnType.MEDIUMBLOB_mysql or ColumnType.LONGBLOB_mysql or ColumnType.TIMESTAMP_BIN or ColumnType.RAW_ora or ColumnType.LONG_RAW_ora or ColumnType.OID_pg or ColumnType.UserDefinedType:
                d.ColumnType = ColumnType.BLOB;
                d.ClearSizes();
                break;
            // DATETIME, DATE and TIME are not listed and keep their carried-over type, while the
            // other timestamp forms become DATETIME with their sizes cleared.
            case ColumnType.DATETIME2_mssql or ColumnType.TIMESTAMP or ColumnType.SMALLDATETIME_mssql
                or ColumnType.TIMESTAMP_WITH_TZ:
                d.ColumnType = ColumnType.DATETIME;
                d.ClearSizes();
                break;
            case ColumnType.TIMESPAN or ColumnType.INTERVAL:
                d = ColumnDefaultMapping(dataType, attributes);
                break;
            // Row id types become NTEXT(18) with scale -1, unlike the other text types, which go
            // to TEXT with no sizes.
            case ColumnType.ROWID_ora or ColumnType.UROWID_ora:
                d.ColumnType = ColumnType.NTEXT;
                d.Precision = 18;
                d.Scale = -1;
                break;
        }
        if (d.Format == Meta.Model.DataTypeSizeFormat.Unknown)
        {
            d.ColumnType = ColumnType.Unknown;
        }

        return d;
    }
}
