/*
 * Declares the metadata vocabulary: interval and date kinds, column data types, supported engines,
 * engine kinds and target versions for one file format. All are plain enums. Their numbering is
 * implicit except where pinned, so member order decides the stored integer values. Attributes
 * attach display text and data-contract names.
 */
using System.ComponentModel;
using System.Runtime.Serialization;
using Util.Attributes;

namespace Meta;

/// <summary>
/// Default is 0. The single units Year through Second take 1 to 6, and the compound ranges follow,
/// ending with MinuteToSecond at 13.
/// </summary>
public enum IntervalType
{
	Default = 0,
	Year,
	Month,
	Day,
	Hour,
	Minute,
	Second,
	YearToMonth,
	DayToHour,
	DayToMinute,
	DayToSecond,
	HourToMinute,
	HourToSecond,
	MinuteToSecond,
}

/// <summary>
/// DateTime, declared first at 0, is the default.
/// </summary>
public enum DateTimeType
{
	DateTime,
	Date,
	Time,
	Year
}
/// <summary>
/// No member has an explicit value, so each one is numbered by its position from Unknown = 0.
/// Inserting or removing a member shifts the number of every member after it.
/// </summary>
public enum ColumnType
{
	Unknown,
	UI1, //probably never useful anywhere
	I1,
	I2,
	UI2,
	I3,
	UI3,
	I4,
	UI4,
	I8,
	UI8,
	YEAR, //contained in other types, but supported by mysql, and... probably nowhere else???
	FLOAT, //user specified binary precision, may be upcast to double
	FLOAT_binprecision, //SPECIFIC precision (16bit / 24bit / 53bit)
	DOUBLE,
	DECIMAL,
	MONEY_FRAC4,
	MONEY_FRAC2,
	SMALLMONEY_mssql,
	TIME,
	TIMESPAN,
	DATE,
	DATETIME, //SDC distinguishes between datetime and date, but we... do not, but are also able to scan the db
	DATETIME2_mssql,
	TIMESTAMP,
	SMALLDATETIME_mssql,
	TIMESTAMP_WITH_TZ,
	CHAR,
	VARCHAR,
	VARCHARMAX_mssql,
	NCHAR,
	NVARCHAR,
	NVARCHARMAX_mssql,
	TEXT,
	TINYTEXT_mysql,
	MEDIUMTEXT_mysql,
	LONGTEXT_mysql,
	NTEXT,
	BIT, //specified binary bitlength
	VARBIT,
	BOOLEAN,
	BINARY,
	VARBINARY,
	VARBINARYMAX_mssql,
	IMAGE_mssql,
	BLOB,
	TINYBLOB_mysql,
	MEDIUMBLOB_mysql,
	LONGBLOB_mysql,
	TIMESTAMP_BIN, //rowversion in mssql
	/// <summary>
	/// The data-contract name is citext_pg, so the serialized text differs from the member name.
	/// </summary>
	[EnumMember(Value = "citext_pg")]
	CITEXT, //char, but blind to case.
	GUID,
	SQLVARIANT,
	HIERARCHYID,
	GEOGRAPHY, //spatial types (generic)
	GEOMETRY,
	XML,
	ARRAY,
	JSON,
	JSONB,
	ENUM, //unsupported by orthogonal dumpers
	SET_mysql,

	LONG_ora,
	RAW_ora,
	LONG_RAW_ora,
	BFILE_ora,
	ROWID_ora,
	UROWID_ora,
	INTERVAL, //generic interval but has a user-specifier type that impacts size(duration/precision)
	INTERVAL_YEAR_MONTH,
	INTERVAL_DAY_SECOND,
	CIDR_pg,
	INET_pg,
	MACADDR_pg,
	OID_pg,
	HSTORE_pg,

	TABLE,
	AssemblyType, //CLR assembly in MSSQL
	UserDefinedType,
	CSTRING,
	REFCURSOR, //values in a cursor
	// The engine-specific types that TableColumn, the engines and the adapters name.
	SERIAL_MSACCESS, LONG_raw_mssql, NVARCHAR_MAX_sybase, NROWTEXT_advantage, ZONEDDATETIME_advantage, ZONEDTIME_advantage, SOUNDEX_advantage,
	CISTRING, GeometryCollection_clickhouse, Enum16_clickhouse, MULTILINESTRING, SERIAL8_informix,
	VARCHAR_MAX_sybase, NCHAR_sybase, NVARCHAR_sybase,
	Currency_fireb, CHARACTER,
}

/// <summary>
/// Values run in sequence except where pinned. For example, Oracle is 27 and Paradox is pinned to
/// 29, leaving 28 unused, and Yellowbrick ends the middle run at 60. Any new member should take an
/// unused value so no two members share one.
/// </summary>
public enum EngineType
{
	[Description("Unknown")]
	Unknown = 0,
	[Description("Advantage")]
	Advantage,
	[Description("Analytics Platform System")]
	Aps,
	[Description("ANSI")]
	Ansi,
	[Description("Access")]
	Access,
	[Description("CockroachDB ")]
	CockroachDB,
	[Description("CSV")]
	CSV,
	[Description("DB2 iSeries")]
	DB2iSeries,
	[Description("DB2 LUW")]
	DB2Luw,
	[Description("DB2 zOS")]
	DB2zOS,
	[Description("DBF")]
	DBF,
	[Description("Excel")]
	Excel,
	[Description("FileMaker")]
	FileMaker,
	[Description("Firebird")]
	Firebird,
	[Description("Greenplum ")]
	Greenplum,
	[Description("Informix")]
	Informix,
	[Description("Ingres")]
	Ingres,
	[Description("Interbase")]
	Interbase,
	[Description("Json")]
	Json,
	[Description("LocalDB")]
	LocalDb, //deprecated! it's just an sqlserver variant
	[Description("MariaDB ")]
	MariaDB,
	[Description("MySQL")]
	MySQL,
	[Description("Netezza")]
	[EnumMember(Value = "Netezza")]
	Netezza,
	[Description("NexusDB")]
	NexusDB,
	[Description("NuoDB")]
	NuoDb,
	[Description("ODBC")]
	ODBC,
	[Description("OLEDB")]
	OLEDB,
	[Description("Oracle")]
	Oracle,
	[Description("Paradox")]
	Paradox = 29,
	[Description("Parquet")]
	Parquet,
	[Description("Pervasive PSQL")]
	Pervasive,
	[Description("PostgreSQL")]
	Postgres,
	[Description("Progress")]
	Progress,
	[Description("QuickBooks")]
	QuickBooks,
	[Description("Amazon RedShift")]
	RedShift,
	[Description("SIARD")]
	Siard,
	[Description("Snowflake")]
	[EnumMember(Value = "Snowflake")]
	Snowflake,
	[Description("Azure SQL Database")]
	SqlAzure, //sqlserver in a trenchcoat
	/// <summary>
	/// This member is pinned above the sequential range. Without the explicit Synapse value below,
	/// Synapse would become 64 and collide with TypeScript, and the members after it would collide
	/// with Java, Go and so on.
	/// </summary>
	[Description("Azure SQL Hyperscale")]
	AzureSqlHyperscale = 63, //sqlserver in a trenchcoat
	/// <summary>
	/// Pinning to 39 restarts the run right after SqlAzure at 38. GuptaSqlBase then becomes 40, and
	/// it also carries sqlbase as an alternate string in EnumMemberFallback.
	/// </summary>
	[Description("Synapse Dedicated Pool")]
	Synapse = 39,  //sqlserver in a trenchcoat
			  //didn't want to break anything higher in the enum
	[Description("Gupta SQLBase")]
	[EnumMember(Value = "GuptaSqlBase")]
	[EnumMemberFallback("sqlbase")]
	GuptaSqlBase,
	[Description("SQL Compact")]
	SQLCE,
	[Description("SQLite")]
	SQLite,
	[Description("SQL Server")]
	SQLServer,
	[Description("Sybase ASA")]
	SybaseAsa,
	[Description("Sybase ASE")]
	SybaseAse,
	[Description("Sybase IQ")]
	SybaseIq,
	[Description("Teradata")]
	Teradata,
	[Description("Vertica")]
	Vertica,
	[Description("Vertica ODBC")]
	VerticaOdbc,
	[Description("VistaDB")]
	VistaDB,
	[Description("Databricks")]
	[EnumMember(Value = "Databricks")]
	Databricks,
	[Description("Fabric Warehouse")]
	[EnumMember(Value = "FabricWarehouse")]
	FabricWarehouse,
	[Description("Fabric Lakehouse")]
	[EnumMember(Value = "FabricLakehouse")]
	FabricLakehouse,
	[Description("Python")]
	Python,
	[Description("Spark SQL")]
	SparkSql,
	[Description("BigQuery")]
	[EnumMember(Value = "BigQuery")]
	BigQuery,
	[Description("Spanner")]
	[EnumMember(Value = "Spanner")]
	Spanner,
	[Description("Avro")]
	[EnumMember(Value = "Avro")]
	Avro,
	[Description("Synapse Serverless Pool")]
	[EnumMember(Value = "SynapseServerless")]
	SynapseServerless,
	[Description("Yellowbrick")]
	Yellowbrick,
	/// <summary>
	/// FabricSql at 62 and FabricMirrored at 61 are pinned out of declaration order. They fill the
	/// values between Yellowbrick at 60 and AzureSqlHyperscale at 63.
	/// </summary>
	[Description("Fabric SQL Database")]
	FabricSql = 62,
	[Description("Fabric Mirrored")]
	[EnumMember(Value = "FabricMirrored")]
	FabricMirrored = 61,
	/// <summary>
	/// TypeScript is pinned to 64, so Java, Go and CSharp follow as 65, 66 and 67.
	/// </summary>
	[Description("TypeScript")]
	[EnumMember(Value = "TypeScript")]
	TypeScript = 64,
	[Description("Java")]
	[EnumMember(Value = "Java")]
	Java,
	[Description("Go")]
	[EnumMember(Value = "Go")]
	Go,
	[Description("CSharp")]
	[EnumMember(Value = "CSharp")]
	CSharp,
	/// <summary>
	/// DevNull at 255 and VirtualSeeding at 256 sit far above the others. 256 does not fit in a
	/// byte, which the enum's default int base type allows.
	/// </summary>
	[Description("/dev/null")]
	DevNull = 255,
	//synthetic megtypes for WPILInfo
	[Description("VirtualSeeding")]
	VirtualSeeding = 256,
	// The engine variants that EngineTypeExtensions names, above every value in use.
	SynapseDw = 300,
	SpannerEmulator,
	SqlServerXpress,
	AccessOledb,
	AccessOdbc,
	Db2ExpressC,
	MySqlConnector,
	ArkcaseBackup,
	DataFlex,
	SAPHana,
	// Added: the engines that 004 names (document, lake, file and column stores, a JDBC destination).
	MongoDB,
	CosmosDB,
	Deltalake,
	Cassandra,
	ClickHouse,
	Infobright,
	JsonLines,
	Orc,
	Xml,
	Yaml,
	JDBCDestination,
	// Added: the engines that 003 names (a MySQL-compatible server, the FoxPro database container,
	// a PostgreSQL-wire server, an embedded analytics file).
	TiDb,
	FoxPro,
	YugabyteDB,
	Duckdb,
	// Added: the connection kinds that 003's connection panels name (client-library MySQL/MariaDB,
	// text and fixed-width files, SAP NetWeaver, data lake, OLE DB and A2A sources, Firebird 3).
	MySqlClient,
	MariadbClient,
	Optane,
	Text,
	Fixed,
	SapNw,
	DataLake,
	OslOleDb,
	A2A,
	Firebird3,
	// Added: the Dameng (DM) database that 003's planner names.
	DM
}

/// <summary>
/// Unknown is 0, the default when no kind is set.
/// </summary>
public enum EngineKind
{
	Unknown = 0,
	FileBased,     // Access, Excel, CSV, DBF, Advantage
	FolderBased,   // CSV, Excel
	OdbcBased,     // PostgreSQL, MySQL, SQL Server, Oracle
	ServerBased    // Full client-server
}



/// <summary>
/// VisualFoxPro is 0, so it is the default when nothing is chosen.
/// </summary>
public enum DbfTargetVersionType
{
	[Description("Visual FoxPro")]
	VisualFoxPro,
	[Description("dBase 3")]
	dBase3
}
