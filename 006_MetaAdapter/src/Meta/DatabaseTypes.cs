/*
 * The tables of type definitions per engine that ColumnDataType.FindDefinition and
 * ToString read: the name a type is written with, its ColumnType and its size format. The first
 * definition of a ColumnType is the one written in DDL. Engines with no table of their own use the
 * ANSI table.
 */
using Meta.Model;
using static Meta.ColumnType;
using static Meta.Model.DataTypeSizeFormat;

namespace Meta;

/// <summary>
/// Each table is an ordered list in which several names may share a ColumnType, and order matters
/// because the earliest entry of a type decides its DDL name, so inserting a new alias ahead of an
/// existing one changes the generated DDL.
/// </summary>
public static class DatabaseTypes
{
    /// <summary>
    /// Shorthand for building an entry; leaving out the format makes it Standalone, so the type is
    /// written bare, with no size.
    /// </summary>
    private static ColumnDataTypeDef D(string name, ColumnType type, DataTypeSizeFormat format = Standalone) => new(name, type, format);

    /// <summary>
    /// Upper-case names. By the first-entry rule, I4 is written INTEGER (it comes before INT),
    /// DATETIME is written TIMESTAMP (it comes before DATETIME), FLOAT is written REAL with no size
    /// even though the later FLOAT entry allows an optional one, and DOUBLE is written DOUBLE
    /// PRECISION.
    /// </summary>
    public static readonly ColumnDataTypeDef[] Ansi =
    [
        D("SMALLINT", I2), D("INTEGER", I4), D("INT", I4), D("BIGINT", I8), D("TINYINT", UI1),
        D("REAL", FLOAT), D("FLOAT", FLOAT, Optional), D("DOUBLE PRECISION", DOUBLE), D("DOUBLE", DOUBLE),
        D("DECIMAL", ColumnType.DECIMAL, PrecisionScale), D("NUMERIC", ColumnType.DECIMAL, PrecisionScale), D("MONEY", MONEY_FRAC4),
        D("DATE", DATE), D("TIME", TIME), D("TIMESTAMP", DATETIME), D("DATETIME", DATETIME), D("TIMESTAMP WITH TIME ZONE", TIMESTAMP_WITH_TZ),
        D("INTERVAL", INTERVAL),
        D("CHAR", CHAR, Precision), D("CHARACTER", CHAR, Precision), D("VARCHAR", VARCHAR, Precision), D("CHARACTER VARYING", VARCHAR, Precision),
        D("NCHAR", NCHAR, Precision), D("NVARCHAR", NVARCHAR, Precision), D("CLOB", TEXT), D("TEXT", TEXT), D("NCLOB", NTEXT), D("NTEXT", NTEXT),
        D("BOOLEAN", BOOLEAN), D("BIT", BIT, Optional),
        D("BINARY", BINARY, Precision), D("VARBINARY", VARBINARY, Precision), D("BLOB", BLOB),
        D("UUID", GUID), D("GUID", GUID), D("XML", XML), D("JSON", JSON), D("ARRAY", ARRAY)
    ];

    /// <summary>
    /// Lower-case names, with multi-word names kept whole. The serial names follow the plain
    /// integer names, so I4, I8 and I2 are still written integer, bigint and smallint. Here float
    /// maps to FLOAT_binprecision with a precision, not to FLOAT, and FLOAT is written real.
    /// </summary>
    public static readonly ColumnDataTypeDef[] Postgres =
    [
        D("smallint", I2), D("int2", I2), D("integer", I4), D("int", I4), D("int4", I4), D("bigint", I8), D("int8", I8),
        D("serial", I4), D("bigserial", I8), D("smallserial", I2),
        D("real", FLOAT), D("float4", FLOAT), D("double precision", DOUBLE), D("float8", DOUBLE), D("float", FLOAT_binprecision, Precision),
        D("numeric", ColumnType.DECIMAL, PrecisionScale), D("decimal", ColumnType.DECIMAL, PrecisionScale), D("money", MONEY_FRAC2),
        D("date", DATE), D("time", TIME, Optional), D("time without time zone", TIME, Optional), D("timetz", TIME, Optional), D("time with time zone", TIME, Optional),
        D("timestamp", TIMESTAMP, Optional), D("timestamp without time zone", TIMESTAMP, Optional),
        D("timestamptz", TIMESTAMP_WITH_TZ, Optional), D("timestamp with time zone", TIMESTAMP_WITH_TZ, Optional),
        D("interval", INTERVAL),
        D("char", CHAR, Precision), D("character", CHAR, Precision), D("bpchar", CHAR, Precision),
        D("varchar", VARCHAR, Precision), D("character varying", VARCHAR, Precision), D("text", TEXT), D("citext", CITEXT), D("name", VARCHAR),
        D("boolean", BOOLEAN), D("bool", BOOLEAN), D("bit", BIT, Precision), D("bit varying", VARBIT, Precision), D("varbit", VARBIT, Precision),
        D("bytea", BLOB),
        D("uuid", GUID), D("xml", XML), D("json", JSON), D("jsonb", JSONB),
        D("cidr", CIDR_pg), D("inet", INET_pg), D("macaddr", MACADDR_pg), D("oid", OID_pg), D("hstore", HSTORE_pg),
        D("geography", GEOGRAPHY), D("geometry", GEOMETRY), D("ARRAY", ARRAY), D("USER-DEFINED", UserDefinedType), D("refcursor", REFCURSOR),
        D("cstring", CSTRING)
    ];

    /// <summary>
    /// Signedness is part of the name here: tinyint is I1 while tinyint unsigned is UI1, unlike
    /// Ansi and SQL Server, where tinyint is UI1. real comes after double and also maps to DOUBLE,
    /// so DOUBLE is written double; int precedes integer, so I4 is written int.
    /// </summary>
    public static readonly ColumnDataTypeDef[] MySql =
    [
        D("tinyint", I1), D("tinyint unsigned", UI1), D("smallint", I2), D("smallint unsigned", UI2),
        D("mediumint", I3), D("mediumint unsigned", UI3), D("int", I4), D("integer", I4), D("int unsigned", UI4), D("integer unsigned", UI4),
        D("bigint", I8), D("bigint unsigned", UI8), D("year", YEAR),
        D("float", FLOAT), D("double", DOUBLE), D("real", DOUBLE), D("decimal", ColumnType.DECIMAL, PrecisionScale), D("numeric", ColumnType.DECIMAL, PrecisionScale),
        D("date", DATE), D("time", TIME, Optional), D("datetime", DATETIME, Optional), D("timestamp", TIMESTAMP, Optional),
        D("char", CHAR, Precision), D("varchar", VARCHAR, Precision), D("nchar", NCHAR, Precision), D("nvarchar", NVARCHAR, Precision),
        D("tinytext", TINYTEXT_mysql), D("text", TEXT), D("mediumtext", MEDIUMTEXT_mysql), D("longtext", LONGTEXT_mysql),
        D("bit", BIT, Precision), D("boolean", BOOLEAN), D("bool", BOOLEAN),
        D("binary", BINARY, Precision), D("varbinary", VARBINARY, Precision),
        D("tinyblob", TINYBLOB_mysql), D("blob", BLOB), D("mediumblob", MEDIUMBLOB_mysql), D("longblob", LONGBLOB_mysql),
        D("enum", ENUM), D("set", SET_mysql), D("json", JSON), D("geometry", GEOMETRY), D("uuid", GUID)
    ];

    /// <summary>
    /// INTEGER maps to I8 and precedes BIGINT, so I8 columns are written INTEGER while I4 is
    /// written INT. REAL precedes DOUBLE and maps to DOUBLE, so DOUBLE columns are written REAL. No
    /// entry in this table uses the Optional format.
    /// </summary>
    public static readonly ColumnDataTypeDef[] Sqlite =
    [
        D("INTEGER", I8), D("INT", I4), D("SMALLINT", I2), D("TINYINT", UI1), D("BIGINT", I8),
        D("REAL", DOUBLE), D("DOUBLE", DOUBLE), D("FLOAT", FLOAT), D("NUMERIC", ColumnType.DECIMAL, PrecisionScale), D("DECIMAL", ColumnType.DECIMAL, PrecisionScale),
        D("TEXT", TEXT), D("VARCHAR", VARCHAR, Precision), D("CHAR", CHAR, Precision), D("NVARCHAR", NVARCHAR, Precision), D("NCHAR", NCHAR, Precision), D("CLOB", TEXT),
        D("BLOB", BLOB), D("BOOLEAN", BOOLEAN), D("DATE", DATE), D("DATETIME", DATETIME), D("TIMESTAMP", TIMESTAMP), D("TIME", TIME), D("GUID", GUID)
    ];

    /// <summary>
    /// timestamp and rowversion map to TIMESTAMP_BIN, not to a date type, and TIMESTAMP_BIN is
    /// written timestamp. Date-times with an offset use TIMESTAMP_WITH_TZ through datetimeoffset.
    /// The size of float is Optional here, whereas the Postgres float always takes a Precision.
    /// </summary>
    public static readonly ColumnDataTypeDef[] SqlServer =
    [
        D("tinyint", UI1), D("smallint", I2), D("int", I4), D("bigint", I8),
        D("real", FLOAT), D("float", FLOAT_binprecision, Optional), D("decimal", ColumnType.DECIMAL, PrecisionScale), D("numeric", ColumnType.DECIMAL, PrecisionScale),
        D("money", MONEY_FRAC4), D("smallmoney", SMALLMONEY_mssql),
        D("date", DATE), D("time", TIME, Optional), D("datetime", DATETIME), D("datetime2", DATETIME2_mssql, Optional), D("smalldatetime", SMALLDATETIME_mssql),
        D("datetimeoffset", TIMESTAMP_WITH_TZ, Optional),
        D("char", CHAR, Precision), D("varchar", VARCHAR, Precision), D("nchar", NCHAR, Precision), D("nvarchar", NVARCHAR, Precision),
        D("text", TEXT), D("ntext", NTEXT), D("bit", BIT),
        D("binary", BINARY, Precision), D("varbinary", VARBINARY, Precision), D("image", IMAGE_mssql), D("timestamp", TIMESTAMP_BIN), D("rowversion", TIMESTAMP_BIN),
        D("uniqueidentifier", GUID), D("sql_variant", SQLVARIANT), D("hierarchyid", HIERARCHYID), D("geography", GEOGRAPHY), D("geometry", GEOMETRY), D("xml", XML)
    ];

    /// <summary>
    /// TIMESTAMP maps to DATETIME, as in Ansi. BLOB SUB_TYPE TEXT is listed before BLOB and maps to
    /// TEXT, so TEXT columns are written with the full three-word name. CSTRING takes a precision
    /// here, unlike the Postgres cstring.
    /// </summary>
    public static readonly ColumnDataTypeDef[] Firebird =
    [
        D("SMALLINT", I2), D("INTEGER", I4), D("BIGINT", I8), D("FLOAT", FLOAT), D("DOUBLE PRECISION", DOUBLE),
        D("NUMERIC", ColumnType.DECIMAL, PrecisionScale), D("DECIMAL", ColumnType.DECIMAL, PrecisionScale),
        D("DATE", DATE), D("TIME", TIME), D("TIMESTAMP", DATETIME), D("CHAR", CHAR, Precision), D("VARCHAR", VARCHAR, Precision),
        D("BLOB SUB_TYPE TEXT", TEXT), D("BLOB", BLOB), D("BOOLEAN", BOOLEAN), D("CSTRING", CSTRING, Precision)
    ];

    /// <summary>The table of an engine; the ANSI table for engines with none of their own.</summary>
    public static ColumnDataTypeDef[] Get(EngineType engineType) => engineType switch
    {
        EngineType.Postgres or EngineType.CockroachDB or EngineType.Greenplum or EngineType.RedShift => Postgres,
        EngineType.MySQL or EngineType.MariaDB => MySql,
        EngineType.SQLite => Sqlite,
        EngineType.SQLServer or EngineType.SqlAzure or EngineType.LocalDb or EngineType.Aps => SqlServer,
        EngineType.Firebird or EngineType.Interbase => Firebird,
        _ => Ansi
    };
}
