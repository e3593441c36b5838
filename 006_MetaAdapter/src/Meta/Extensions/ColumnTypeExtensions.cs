/*
 * Sorts ColumnType values into groups such as integral, fractional, text, multibyte, fixed or
 * variable width text, date, time, geo, binary and large object, and maps each ColumnType to the
 * .NET type that holds its values. The groups are frozen sets built once when the type is first
 * used, and each Is... extension is a single lookup in one of them. Composite sets such as
 * NumericTypes, AllTextTypes, VarWidthTextTypes and DateTimeTypes are built from the base sets
 * with Union and Except, so adding a value to a base set also adds it to every composite. Static
 * field initializers run in the order they are written, so each base set must stay declared above
 * any set built from it, or the derived set would be built from a null field and type
 * initialization would fail.
 */
using System.Collections.Frozen;

namespace Meta.Extensions;

public static class ColumnTypeExtensions
{
    /// <summary>
    /// Whole-number types, including YEAR; SystemType maps UI3 and YEAR to int rather than to a
    /// type of matching width or sign.
    /// </summary>
    static readonly FrozenSet<ColumnType> IntegralTypes = new[]
    {
        ColumnType.I1, ColumnType.I2, ColumnType.I3, ColumnType.I4, ColumnType.I8,
        ColumnType.UI1, ColumnType.UI2, ColumnType.UI3, ColumnType.UI4, ColumnType.UI8,
        ColumnType.YEAR
    }.ToFrozenSet();

    /// <summary>
    /// Non-integer numeric types: SystemType maps FLOAT and FLOAT_binprecision to float, DOUBLE to
    /// double, and the decimal and money kinds to decimal.
    /// </summary>
    static readonly FrozenSet<ColumnType> DecimalTypes = new[]
    {
        ColumnType.FLOAT, ColumnType.DOUBLE, ColumnType.DECIMAL,
        ColumnType.MONEY_FRAC2, ColumnType.MONEY_FRAC4,
        ColumnType.SMALLMONEY_mssql,ColumnType.FLOAT_binprecision
    }.ToFrozenSet();

    /// <summary>
    /// BIT is added here only, so IsNumber is true for BIT while both IsNumberIntegral and
    /// IsNumberFractional are false for it.
    /// </summary>
    static readonly FrozenSet<ColumnType> NumericTypes =
        IntegralTypes
            .Union(DecimalTypes)
            .Union([ ColumnType.BIT ])
            .ToFrozenSet();

    /// <summary>
    /// Text types that are not in the multibyte group; CHAR is also listed in FixedWidthTextTypes.
    /// </summary>
    static readonly FrozenSet<ColumnType> TextTypes =
        new[]
        {
            ColumnType.CHAR
            , ColumnType.VARCHAR
            , ColumnType.VARCHARMAX_mssql
            , ColumnType.TEXT
            , ColumnType.CITEXT
        }
       .ToFrozenSet();

    /// <summary>
    /// Text types treated as multibyte by IsTextMultiByte; this list includes the MySQL text sizes,
    /// which TextTypes does not.
    /// </summary>
    static readonly FrozenSet<ColumnType> MultibyteTypes =
        new[]
        {
            ColumnType.NCHAR
            , ColumnType.NVARCHAR
            , ColumnType.NVARCHARMAX_mssql
            , ColumnType.TEXT
            , ColumnType.NTEXT
            , ColumnType.LONGTEXT_mysql
            , ColumnType.MEDIUMTEXT_mysql
            , ColumnType.TINYTEXT_mysql
        }
       .ToFrozenSet();

    /// <summary>
    /// Union removes duplicates, so a type listed in both TextTypes and MultibyteTypes is counted
    /// once in AllTextTypes.
    /// </summary>
    static readonly FrozenSet<ColumnType> AllTextTypes = TextTypes.Union(MultibyteTypes).ToFrozenSet();

    /// <summary>
    /// Only CHAR and NCHAR count as fixed width; every other text type falls into
    /// VarWidthTextTypes.
    /// </summary>
    static readonly FrozenSet<ColumnType> FixedWidthTextTypes =
        new[]
        {
            ColumnType.CHAR
            , ColumnType.NCHAR
        }
       .ToFrozenSet();


    /// <summary>
    /// Derived as all text types minus the fixed-width ones: for example, VARCHAR and NTEXT test
    /// true for IsTextVarWidth and CHAR tests false.
    /// </summary>
    static readonly FrozenSet<ColumnType> VarWidthTextTypes = AllTextTypes.Except(FixedWidthTextTypes).ToFrozenSet();

    /// <summary>
    /// Date-bearing types; TIMESTAMP_WITH_TZ is included here even though SystemType gives it
    /// DateTimeOffset rather than DateTime.
    /// </summary>
    static readonly FrozenSet<ColumnType> DateTypes =
        new[]
        {
            ColumnType.DATE
            , ColumnType.DATETIME
            , ColumnType.DATETIME2_mssql
            , ColumnType.SMALLDATETIME_mssql
            , ColumnType.TIMESTAMP
            , ColumnType.TIMESTAMP_WITH_TZ
        }.ToFrozenSet();

    static readonly FrozenSet<ColumnType> TimeTypes =
        new[]
        {
            ColumnType.TIME
            , ColumnType.TIMESPAN
        }.ToFrozenSet();

    /// <summary>
    /// Union of date and time types, so IsDateTime is true whenever IsDate or IsTime is true.
    /// </summary>
    static readonly FrozenSet<ColumnType> DateTimeTypes =
        DateTypes.Union(TimeTypes).ToFrozenSet();

    static readonly FrozenSet<ColumnType> GeoTypes =
        new[]
        {
            ColumnType.GEOMETRY
            , ColumnType.GEOGRAPHY
        }.ToFrozenSet();

    static readonly FrozenSet<ColumnType> BinaryTypes =
        new[]
        {
            ColumnType.BINARY
            , ColumnType.VARBINARY
            , ColumnType.VARBINARYMAX_mssql
            , ColumnType.BLOB
            , ColumnType.TINYBLOB_mysql
            , ColumnType.MEDIUMBLOB_mysql
            , ColumnType.LONGBLOB_mysql
            , ColumnType.IMAGE_mssql
        }.ToFrozenSet();

    /// <summary>
    /// Groups types by storage size rather than by kind, mixing text, binary, geo and XML types, so
    /// IsLargeObject overlaps IsText, IsBinaryOrBlob, IsGeo and IsXml.
    /// </summary>
    static readonly FrozenSet<ColumnType> LargeObjectTypes =
        new[]
        {
            ColumnType.VARBINARYMAX_mssql
            , ColumnType.VARCHARMAX_mssql
            , ColumnType.NVARCHARMAX_mssql
            , ColumnType.BLOB
            , ColumnType.TEXT
            , ColumnType.NTEXT
            , ColumnType.MEDIUMBLOB_mysql
            , ColumnType.LONGBLOB_mysql
            , ColumnType.LONGTEXT_mysql
            , ColumnType.MEDIUMTEXT_mysql
            , ColumnType.GEOMETRY
            , ColumnType.GEOGRAPHY
            , ColumnType.XML
        }.ToFrozenSet();

    /// <summary>
    /// Each predicate is one frozen-set lookup; a type found in no set returns false from all of
    /// them and never throws, unlike SystemType.
    /// </summary>
    public static bool IsNumberIntegral(this ColumnType type) => IntegralTypes.Contains(type);
    public static bool IsNumberFractional(this ColumnType type) => DecimalTypes.Contains(type);
    public static bool IsNumber(this ColumnType type) => NumericTypes.Contains(type);
    public static bool IsText(this ColumnType type) => AllTextTypes.Contains(type);
    public static bool IsTextMultiByte(this ColumnType type) => MultibyteTypes.Contains(type);
    public static bool IsTextFixedWidth(this ColumnType type) => FixedWidthTextTypes.Contains(type);
    public static bool IsTextVarWidth(this ColumnType type) => VarWidthTextTypes.Contains(type);
    public static bool IsDate(this ColumnType type) => DateTypes.Contains(type);
    public static bool IsTime(this ColumnType type) => TimeTypes.Contains(type);
    public static bool IsDateTime(this ColumnType type) => DateTimeTypes.Contains(type);
    public static bool IsGeo(this ColumnType type) => GeoTypes.Contains(type);
    public static bool IsBinaryOrBlob(this ColumnType type) => BinaryTypes.Contains(type);
    public static bool IsLargeObject(this ColumnType type) => LargeObjectTypes.Contains(type);
    /// <summary>
    /// A direct comparison is used because XML is a single value; XML is also a member of
    /// LargeObjectTypes.
    /// </summary>
    public static bool IsXml(this ColumnType type) => type == ColumnType.XML;

    /// <summary>
    /// Maps each column type to the CLR type its values are carried as. Several database types
    /// share one target: every money kind gives decimal, and ROWID_ora, TABLE and Unknown give
    /// object. Any value not listed, such as an integer cast to ColumnType outside the defined
    /// members, throws SwitchExpressionException instead of falling back to object.
    /// </summary>
    public static System.Type SystemType(this ColumnType item) => item switch
    {
        ColumnType.UI1 => typeof(byte),
        ColumnType.I1 => typeof(sbyte),
        ColumnType.I2 => typeof(short),
        ColumnType.UI2 => typeof(ushort),
        ColumnType.I3 => typeof(int),
        ColumnType.UI3 => typeof(int),
        ColumnType.I4 => typeof(int),
        ColumnType.UI4 => typeof(uint),
        ColumnType.I8 => typeof(long),
        ColumnType.UI8 => typeof(ulong),
        ColumnType.FLOAT => typeof(float),
        ColumnType.FLOAT_binprecision => typeof(float),
        ColumnType.DOUBLE => typeof(double),
        ColumnType.INTERVAL => typeof(double),
        ColumnType.DECIMAL => typeof(decimal),
        ColumnType.MONEY_FRAC2 => typeof(decimal),
        ColumnType.MONEY_FRAC4 => typeof(decimal),
        ColumnType.SMALLMONEY_mssql => typeof(decimal),
        ColumnType.DATE => typeof(DateTime),
        ColumnType.DATETIME => typeof(DateTime),
        ColumnType.SMALLDATETIME_mssql => typeof(DateTime),
        ColumnType.DATETIME2_mssql => typeof(DateTime),
        ColumnType.TIMESTAMP => typeof(DateTime),
        ColumnType.TIME => typeof(TimeSpan),
        ColumnType.TIMESPAN => typeof(TimeSpan),
        ColumnType.YEAR => typeof(int),
        ColumnType.CHAR => typeof(string),
        ColumnType.VARCHAR => typeof(string),
        ColumnType.NCHAR => typeof(string),
        ColumnType.TEXT => typeof(string),
        ColumnType.NVARCHAR => typeof(string),
        ColumnType.TINYTEXT_mysql => typeof(string),
        ColumnType.MEDIUMTEXT_mysql => typeof(string),
        ColumnType.LONGTEXT_mysql => typeof(string),
        ColumnType.NTEXT => typeof(string),
        ColumnType.VARCHARMAX_mssql => typeof(string),
        ColumnType.NVARCHARMAX_mssql => typeof(string),
        //https://docs.microsoft.com/en-us/sql/connect/ado-net/sql/compare-sql-clr-types
        ColumnType.XML => typeof(string), 
        ColumnType.LONG_ora => typeof(string),
        ColumnType.JSON => typeof(string),
        ColumnType.JSONB => typeof(string),
        ColumnType.BIT => typeof(byte),
        ColumnType.BOOLEAN => typeof(bool),
        ColumnType.BINARY => typeof(byte[]),
        ColumnType.VARBINARY => typeof(byte[]),
        ColumnType.TINYBLOB_mysql => typeof(byte[]),
        ColumnType.MEDIUMBLOB_mysql => typeof(byte[]),
        ColumnType.LONGBLOB_mysql => typeof(byte[]),
        ColumnType.BLOB => typeof(byte[]),
        ColumnType.IMAGE_mssql => typeof(byte[]),
        ColumnType.VARBINARYMAX_mssql => typeof(byte[]),
        ColumnType.TIMESTAMP_BIN => typeof(byte[]),
        ColumnType.RAW_ora => typeof(byte[]),
        ColumnType.LONG_RAW_ora => typeof(byte[]),
        ColumnType.GUID => typeof(Guid),
        ColumnType.HIERARCHYID => typeof(Microsoft.SqlServer.Types.SqlHierarchyId),
        ColumnType.GEOGRAPHY => typeof(Microsoft.SqlServer.Types.SqlGeography),
        ColumnType.GEOMETRY => typeof(Microsoft.SqlServer.Types.SqlGeometry),
        ColumnType.ARRAY => typeof(object[]),
        ColumnType.ENUM => typeof(object[]),
        ColumnType.SET_mysql => typeof(object[]),
        ColumnType.TIMESTAMP_WITH_TZ => typeof(DateTimeOffset),
        ColumnType.ROWID_ora => typeof(object),
        ColumnType.UROWID_ora => typeof(object),
        ColumnType.TABLE => typeof(object),
        ColumnType.AssemblyType => typeof(object),
        ColumnType.UserDefinedType => typeof(object),
        ColumnType.Unknown => typeof(object),
        ColumnType.SQLVARIANT => typeof(object),
        ColumnType.BFILE_ora => typeof(object),
        ColumnType.VARBIT => typeof(byte[]),
        ColumnType.CITEXT => typeof(string),
        ColumnType.INTERVAL_YEAR_MONTH => typeof(string),
        ColumnType.INTERVAL_DAY_SECOND => typeof(string),
        ColumnType.CIDR_pg => typeof(object),
        ColumnType.INET_pg => typeof(object),
        ColumnType.MACADDR_pg => typeof(object),
        ColumnType.OID_pg => typeof(object),
        ColumnType.HSTORE_pg => typeof(object),
        ColumnType.CSTRING => typeof(object),
        _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(item)
    };
}
