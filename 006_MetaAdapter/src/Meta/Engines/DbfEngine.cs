/*
 * Maps source column types onto dBase-style field types in one of three variants picked from the
 * database attributes, and keeps identifiers within this format's limits. SanitizedDataType only
 * dispatches: it lowercases attributes.Version and hands the column to Xbs, Clipper or CalPoly.
 * Each variant builds a fresh ColumnDataType for the DBF type, sets a type with a fixed or capped
 * precision and scale, and marks a result whose Format is Unknown as ColumnType.Unknown. The
 * variants mostly agree but differ in how they store dates, binary and long text,
 * and in which source types they leave unchanged.
 */
using Meta.Extensions;

namespace Meta.Engines;

public class DbfEngine : BaseEngine
{
    public DbfEngine() {}
    public override bool SupportsSchemas => false;
    public override char ClosingDelimiter => '"';
    public override char OpeningDelimiter => '"';
    /// <summary>
    /// Double quotes are doubled after base escaping, so a quote inside a name stays within the
    /// double-quote delimiters.
    /// </summary>
    public override string Escape(string value) => base.Escape(value)?.Replace("\"", "\"\"");
    public override EngineType Type => EngineType.DBF;
    /// <summary>
    /// Field names are held to 10 characters, while MaxTableNameLength lets table names reach 255.
    /// </summary>
    public override int MaxIdentifierLength => 10;
    public override int MaxTableNameLength => 255;

    public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
    {
        ColumnDataType ct;
        // A null attributes makes the switch value null and falls to the default branch, as does
        // any version other than xbs, clipper or calpoly, so CalPoly is the fallback. Lowercasing
        // makes the version match ignore case.
        switch (attributes?.Version.ToLowerInvariant())
        {
            case "xbs":
                ct = Xbs(dataType);
                break;
            case "clipper":
                ct = Clipper(dataType);
                break;
            case "calpoly":
                ct = CalPoly(dataType);
                break;
            default:
                ct = CalPoly(dataType);
                break;
        }
        return ct;
    }

    /// <summary>
    /// The switch reads a.ColumnType, the source type, while each case writes to dataType, which
    /// starts as a new DBF ColumnDataType filled by Use from a.
    /// </summary>
    ColumnDataType Xbs(ColumnDataType a)
    {
        ColumnDataType dataType = new ColumnDataType(Type).Use(a);
        
        switch (a.ColumnType)
        {
            // Every integer of 32 bits or less, and YEAR, becomes I4 with precision 4 and scale 0.
            case ColumnType.UI1 or ColumnType.I1 or ColumnType.I2 or ColumnType.UI2 or ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.UI4 or ColumnType.YEAR:
                dataType.ColumnType = ColumnType.I4;
                dataType.Precision = 4;
                dataType.Scale = 0;
                break;

            // 64-bit integers are held as DECIMAL(20,0); 20 digits covers the largest UI8 value,
            // 18446744073709551615, and every I8 magnitude.
            case ColumnType.I8 or ColumnType.UI8:
                dataType.ColumnType = ColumnType.DECIMAL;
                dataType.Precision = 20;
                dataType.Scale = 0;
                break;

            // Binary, OID and user-defined types become VARBINARY with precision 10, where CalPoly
            // uses 4 for nearly the same set.
            case ColumnType.VARBIT or ColumnType.BINARY or ColumnType.VARBINARYMAX_mssql or ColumnType.IMAGE_mssql or ColumnType.TINYBLOB_mysql or ColumnType.MEDIUMBLOB_mysql or ColumnType.LONGBLOB_mysql or ColumnType.TIMESTAMP_BIN or ColumnType.RAW_ora or ColumnType.LONG_RAW_ora or ColumnType.OID_pg or ColumnType.UserDefinedType:
                dataType.ColumnType = ColumnType.VARBINARY;
                dataType.Precision = 10;
                dataType.Scale = 0;
                break;

            // All four character types become VARCHAR capped at 254, so VARCHAR(300) becomes
            // VARCHAR(254) and NCHAR(20) becomes VARCHAR(20).
            case ColumnType.CHAR or ColumnType.VARCHAR or ColumnType.NCHAR or ColumnType.NVARCHAR:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = Math.Min(a.Precision, 254);
                dataType.Scale = 0;
                break;

            case ColumnType.BIT or ColumnType.BOOLEAN:
                dataType.ColumnType = ColumnType.BOOLEAN;
                dataType.Precision = 1;
                dataType.Scale = 0;
                break;

            // GUIDs are stored as 36-character text, the length of the hyphenated form, and any
            // default is dropped.
            case ColumnType.GUID:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 36;
                dataType.Scale = 0;
                dataType.DefaultValue = null;
                break;

            // Money and interval types go to ColumnDefaultMapping with only the source column, and
            // its result replaces the working copy.
            case ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql:
                dataType = ColumnDefaultMapping(a);
                break;

            // Every date and timestamp form, time zone included, becomes DATE with precision 8,
            // while TIME goes to a five-character VARCHAR below.
            case ColumnType.DATE or ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.TIMESTAMP or ColumnType.SMALLDATETIME_mssql or ColumnType.TIMESTAMP_WITH_TZ:
                dataType.ColumnType = ColumnType.DATE;
                dataType.Precision = 8;
                dataType.Scale = 0;
                break;

            case ColumnType.TIME:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 5;//"24:00"
                dataType.Scale = 0;
                break;

            case ColumnType.TIMESPAN or ColumnType.INTERVAL:
                dataType = ColumnDefaultMapping(a);
                break;

            case ColumnType.HIERARCHYID:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 254;
                dataType.Scale = 0;
                break;

            // Spatial types, like the long text types below, become TEXT with precision 10, the
            // same size this variant gives binary types.
            case ColumnType.GEOGRAPHY or ColumnType.GEOMETRY:
                dataType.ColumnType = ColumnType.TEXT;
                dataType.Precision = 10;
                dataType.Scale = 0;
                break;

            case ColumnType.VARCHARMAX_mssql or ColumnType.NVARCHARMAX_mssql or ColumnType.TEXT or ColumnType.TINYTEXT_mysql or ColumnType.MEDIUMTEXT_mysql or ColumnType.LONGTEXT_mysql or ColumnType.NTEXT or ColumnType.CITEXT or ColumnType.XML or ColumnType.JSON or ColumnType.JSONB or ColumnType.LONG_ora or ColumnType.HSTORE_pg:
                dataType.ColumnType = ColumnType.TEXT;
                dataType.Precision = 10;
                dataType.Scale = 0;
                break;

            case ColumnType.FLOAT or ColumnType.FLOAT_binprecision or ColumnType.DOUBLE:
                dataType.ColumnType = ColumnType.DOUBLE;
                dataType.Precision = 8;
                dataType.Scale = -1; //Floating
                break;

            case ColumnType.ROWID_ora or ColumnType.UROWID_ora:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 18;
                dataType.Scale = 0;
                break;

            // The address, ENUM and SET cases leave Scale as Use set it; ENUM and SET get 255
            // characters.
            case ColumnType.CIDR_pg or ColumnType.INET_pg or ColumnType.MACADDR_pg:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 50;// VARCHAR(15) per IPv4 address, VARCHAR(45) per IPv6, VARCHAR(18)/ VARCHAR(45) per MAC address
                break;

            case ColumnType.ENUM or ColumnType.SET_mysql:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 255;
                break;
        }
        // A result whose Format is Unknown gets ColumnType.Unknown. Source types that no case
        // names, such as DECIMAL, keep the carried-over type and reach this check unchanged.
        if (dataType.Format == Meta.Model.DataTypeSizeFormat.Unknown)
        {
            dataType.ColumnType = ColumnType.Unknown;
        }

        return dataType;
    }

    /// <summary>
    /// This variant differs from Xbs and CalPoly in several places. I8 and UI8 become DECIMAL(20,0)
    /// as in the other variants, while I4 itself is not listed and keeps its carried-over form.
    /// Character types other than VARCHAR keep their precision rather than being capped. DATE,
    /// TIMESTAMP, FLOAT and DOUBLE are left as they came.
    /// </summary>
    ColumnDataType Clipper(ColumnDataType a)
    {
        ColumnDataType dataType = new ColumnDataType(Type).Use(a);

        switch (a.ColumnType)
        {
            case ColumnType.UI1 or ColumnType.I1 or ColumnType.I2 or ColumnType.UI2 or ColumnType.I3 or ColumnType.UI3 or ColumnType.UI4 or ColumnType.YEAR:
                dataType.ColumnType = ColumnType.I4;
                dataType.Precision = 4;
                dataType.Scale = 0;
                break;

            case ColumnType.I8 or ColumnType.UI8:
                dataType.ColumnType = ColumnType.DECIMAL;
                dataType.Precision = 20;
                dataType.Scale = 0;
                break;

            // Binary-like types become BINARY with precision 10, while BINARY and VARBINARY
            // themselves pass through unchanged.
            case ColumnType.VARBIT or ColumnType.IMAGE_mssql or ColumnType.TINYBLOB_mysql or ColumnType.MEDIUMBLOB_mysql or ColumnType.LONGBLOB_mysql or ColumnType.TIMESTAMP_BIN or ColumnType.RAW_ora or ColumnType.LONG_RAW_ora:
                dataType.ColumnType = ColumnType.BINARY;
                dataType.Precision = 10;
                dataType.Scale = 0;
                break;

            // Only the type and scale change, so NVARCHAR(500) becomes VARCHAR(500).
            case ColumnType.CHAR or ColumnType.NCHAR or ColumnType.NVARCHAR:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Scale = 0;
                break;

            case ColumnType.BIT or ColumnType.BOOLEAN:
                dataType.ColumnType = ColumnType.BOOLEAN; 
                dataType.Precision = 1;
                dataType.Scale = 0;
                break;

            case ColumnType.GUID:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 36;
                dataType.Scale = 0;
                dataType.DefaultValue = null;
                break;

            case ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql:
                dataType = ColumnDefaultMapping(a);
                break;

            // TIME and the datetime forms become DATE with precision 8, and Scale keeps its
            // carried-over value.
            case ColumnType.TIME or ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.SMALLDATETIME_mssql:
                dataType.ColumnType = ColumnType.DATE; 
                dataType.Precision = 8;
                break;

            case ColumnType.TIMESPAN or ColumnType.INTERVAL:
                dataType = ColumnDefaultMapping(a);
                break;

            case ColumnType.HIERARCHYID:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 254;
                dataType.Scale = 0;
                break;

            // Spatial, long text and VARBINARYMAX_mssql types have their sizes cleared instead of
            // getting the fixed precision that Xbs and CalPoly assign.
            case ColumnType.GEOGRAPHY or ColumnType.GEOMETRY:
                dataType.ColumnType = ColumnType.TEXT;
                dataType.ClearSizes();
                break;

            case ColumnType.VARBINARYMAX_mssql:
                dataType.ColumnType = ColumnType.BINARY;
                dataType.ClearSizes();
                break;

            case ColumnType.VARCHARMAX_mssql or ColumnType.NVARCHARMAX_mssql or ColumnType.TEXT or ColumnType.TINYTEXT_mysql or ColumnType.MEDIUMTEXT_mysql or ColumnType.LONGTEXT_mysql or ColumnType.NTEXT or ColumnType.XML or ColumnType.JSON or ColumnType.JSONB or ColumnType.LONG_ora:
                dataType.ColumnType = ColumnType.TEXT;
                dataType.ClearSizes();
                break;

            // Only the bit-precision float is rewritten, to FLOAT with precision 19 and scale 4.
            case ColumnType.FLOAT_binprecision:
                dataType.ColumnType = ColumnType.FLOAT;
                dataType.Precision = 19;
                dataType.Scale = 4;
                break;

            case ColumnType.ROWID_ora or ColumnType.UROWID_ora:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 18;
                dataType.Scale = 0;
                break;
        }

        // The same Unknown check as in Xbs, applied to the Clipper result.
        if (dataType.Format == Meta.Model.DataTypeSizeFormat.Unknown)
        {
            dataType.ColumnType = ColumnType.Unknown;
        }

        return dataType;
    }

    /// <summary>
    /// This variant is also the default. It follows Xbs for integers, characters, GUIDs, floats,
    /// addresses and ENUM/SET. It differs by sending TIME and every datetime form to DATETIME(8)
    /// while DATE stays DATE(8), and by giving binary, VARBINARYMAX_mssql and long text a precision
    /// of 4 where Xbs uses 10.
    /// </summary>
    ColumnDataType CalPoly(ColumnDataType a)
    {
        ColumnDataType dataType = new ColumnDataType(Type).Use(a);

        switch (a.ColumnType)
        {
            case ColumnType.UI1 or ColumnType.I1 or ColumnType.I2 or ColumnType.UI2 or ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.UI4 or ColumnType.YEAR:
                dataType.ColumnType = ColumnType.I4;
                dataType.Precision = 4;
                dataType.Scale = 0;
                break;

            case ColumnType.I8 or ColumnType.UI8:
                dataType.ColumnType = ColumnType.DECIMAL;
                dataType.Precision = 20;
                dataType.Scale = 0;
                break;

            case ColumnType.VARBIT or ColumnType.BINARY or ColumnType.IMAGE_mssql or ColumnType.TINYBLOB_mysql or ColumnType.MEDIUMBLOB_mysql or ColumnType.LONGBLOB_mysql or ColumnType.TIMESTAMP_BIN or ColumnType.RAW_ora or ColumnType.LONG_RAW_ora or ColumnType.OID_pg or ColumnType.UserDefinedType:
                dataType.ColumnType = ColumnType.VARBINARY;
                dataType.Precision = 4;
                dataType.Scale = 0;
                break;

            case ColumnType.CHAR or ColumnType.VARCHAR or ColumnType.NCHAR or ColumnType.NVARCHAR:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = Math.Min(a.Precision, 254);
                dataType.Scale = 0;
                break;

            case ColumnType.BIT or ColumnType.BOOLEAN:
                dataType.ColumnType = ColumnType.BOOLEAN;
                dataType.Precision = 1;
                dataType.Scale = 0;
                break;

            case ColumnType.GUID:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 36;
                dataType.Scale = 0;
                dataType.DefaultValue = null;
                break;

            case ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql:
                dataType = ColumnDefaultMapping(a);
                break;

            // TIME is grouped with the datetime forms here, so it becomes DATETIME(8) rather than
            // the text form Xbs uses.
            case ColumnType.TIME or ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.TIMESTAMP or ColumnType.SMALLDATETIME_mssql or ColumnType.TIMESTAMP_WITH_TZ:
                dataType.ColumnType = ColumnType.DATETIME;
                dataType.Precision = 8;
                dataType.Scale = 0;
                break;

            case ColumnType.DATE:
                dataType.ColumnType = ColumnType.DATE;
                dataType.Precision = 8;
                dataType.Scale = 0;
                break;
            
            case ColumnType.TIMESPAN or ColumnType.INTERVAL:
                dataType = ColumnDefaultMapping(a);
                break;

            case ColumnType.HIERARCHYID:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 254;
                dataType.Scale = 0;
                break;

            case ColumnType.GEOGRAPHY or ColumnType.GEOMETRY:
                dataType.ColumnType = ColumnType.TEXT;
                dataType.Precision = 4;
                dataType.Scale = 0;
                break;

            // VARBINARYMAX_mssql is listed on its own here and ends as VARBINARY(4), matching the
            // other binary types of this variant.
            case ColumnType.VARBINARYMAX_mssql:
                dataType.ColumnType = ColumnType.VARBINARY;
                dataType.Precision = 4;
                dataType.Scale = 0;
                break;

            case ColumnType.VARCHARMAX_mssql or ColumnType.NVARCHARMAX_mssql or ColumnType.TEXT or ColumnType.TINYTEXT_mysql or ColumnType.MEDIUMTEXT_mysql or ColumnType.LONGTEXT_mysql or ColumnType.NTEXT or ColumnType.CITEXT or ColumnType.XML or ColumnType.JSON or ColumnType.JSONB or ColumnType.LONG_ora or ColumnType.HSTORE_pg:
                dataType.ColumnType = ColumnType.TEXT;
                dataType.Precision = 4;
                dataType.Scale = 0;
                break;

            case ColumnType.FLOAT or ColumnType.FLOAT_binprecision or ColumnType.DOUBLE:
                dataType.ColumnType = ColumnType.DOUBLE;
                dataType.Precision = 8;
                dataType.Scale = -1; //Floating
                break;

            case ColumnType.ROWID_ora or ColumnType.UROWID_ora:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 18;
                dataType.Scale = 0;
                break;

            case ColumnType.CIDR_pg or ColumnType.INET_pg or ColumnType.MACADDR_pg:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 50;// VARCHAR(15) per IPv4 address, VARCHAR(45) per IPv6, VARCHAR(18)/ VARCHAR(45) per MAC address
                break;

            case ColumnType.ENUM or ColumnType.SET_mysql:
                dataType.ColumnType = ColumnType.VARCHAR;
                dataType.Precision = 255;
                break;
        }
        // The same Unknown check as in the other variants, applied to the CalPoly result.
        if (dataType.Format == Meta.Model.DataTypeSizeFormat.Unknown)
        {
            dataType.ColumnType = ColumnType.Unknown;
        }

        return dataType;
    }

    /// <summary>
    /// Only spaces are replaced, with underscores, and the name is not shortened here, although
    /// MaxIdentifierLength states a 10-character limit.
    /// </summary>
    protected override string SanitizedIdentifierText(string name, MetadataObjectType? metaType = null) => name.Replace(' ', '_');
}
