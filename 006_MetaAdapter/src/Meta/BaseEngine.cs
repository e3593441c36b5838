/*
 * Supplies the shared behaviour that every database engine adapter inherits, along with a static
 * catalogue of supported engines and lookups between engine type, connection-string code and
 * display name. Derived engines fill in the abstract identity members: type, identifier
 * delimiters, schema support and identifier length. The base methods build on those members.
 * Sanitized and ShouldExpand use the delimiters and the length limit, while SqlValue and
 * ColumnDefaultMapping use Type to pick SQLite-specific literal forms and to tag the data types
 * they produce. ColumnDefaultMapping routes most remapped types through the virtual
 * SanitizedDataType, and Sanitized runs through the virtual SanitizedIdentifierText, so overriding
 * either hook changes every caller. The only instance state is the escape mode and the set of
 * non-indexable types, and derived engines may replace both.
 */
using System.Collections.Frozen;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text;
using Meta.Engines;
using Meta.Extensions;
using Meta.Interfaces;
using Util;
using Util.Extensions;

namespace Meta;

/// <summary>
/// Base class for database engines.
/// </summary>
public abstract class BaseEngine : IEngine, IUnderstandsDefaultValue
{
    /// <summary>Added: the extension of a new local database file (an SQLite target), as its name gives it.</summary>
    public const string FileExtensionLdb = ".ldb";

    /// <summary>
    /// Single source for every static lookup below; each entry pairs an engine type with its
    /// connection-string code and display name. GetInfo, CodeFromType and NameFromType take the
    /// first entry whose type matches, and TypeFromName and TypeFromCode take the first entry whose
    /// code or name matches. An engine type missing here, such as EngineType.OLEDB or Unknown,
    /// therefore has no code or name, and a duplicated code makes the later entry unreachable by
    /// code.
    /// </summary>
    private static readonly DatabaseInfo[] DatabaseList =
    [
        new(EngineType.Access, "access", "Microsoft Access"),
        new(EngineType.Advantage, "advantage", "SAP Advantage Database Server"),
        new(EngineType.Aps, "aps", "PAS Aps"),
        new(EngineType.CockroachDB, "cockroachdb", "CockroachDB"),
        new(EngineType.CSV, "csv", "CSV Files"),
        new(EngineType.BigQuery, "BigQuery", "Google BigQuery"),
        new(EngineType.Databricks, "Databricks", "Databricks Lakehouse"),
        new(EngineType.DB2iSeries, "db2iseries", "IBM DB2 iSeries"),
        new(EngineType.DB2Luw, "db2luw", "IBM DB2 Linux/Unix/Windows"),
        new(EngineType.DB2zOS, "db2zos", "IBM DB2 zOS"),
        new(EngineType.DBF, "dbf", "SAP DBF Files"),
        new(EngineType.Excel, "excel", "Microsoft Excel"),
        new(EngineType.FabricLakehouse, "FabricLakehouse", "Microsoft Fabric Lakehouse"),
        new(EngineType.FabricMirrored, "FabricMirrored", "Microsoft Fabric Mirrored"),
        new(EngineType.FabricWarehouse, "FabricWarehouse", "Microsoft Fabric Warehouse"),
        new(EngineType.FabricSql, "FabricSql", "Microsoft Fabric SQL Database"),
        new(EngineType.FileMaker, "FileMaker", "FileMaker"),
        new(EngineType.Firebird, "firebird", "Firebird"),
        new(EngineType.Greenplum, "greenplum", "Greenplum"),
        new(EngineType.Informix, "informix", "IBM Informix"),
        new(EngineType.Ingres, "ingres", "Ingres Corporation"),
        new(EngineType.Interbase, "interbase", "Embarcadero InterBase"),
        new(EngineType.Json, "json", "JSON Files"),
        new(EngineType.LocalDb, "localdb", "Microsoft .NET LocalDB"),
        new(EngineType.MariaDB, "mariadb", "MariaDB"),
        new(EngineType.MySQL, "mysql", "MySQL"),
        new(EngineType.Netezza, "Netezza", "IBM Netezza"),
        new(EngineType.NexusDB, "nexusdb", "NexusDB"),
        new(EngineType.NuoDb, "NuoDB", "NuoDB"),
        new(EngineType.ODBC, "odbc", "Open Database Connectivity"),
        new(EngineType.Oracle, "oracle", "Oracle"),
        new(EngineType.Paradox, "paradox", "Paradox"),
        new(EngineType.Parquet, "parquet", "Parquet Files"),
        new(EngineType.Pervasive, "pervasive", "Pervasive PSQL"),
        new(EngineType.Postgres, "PG", "PostgreSQL"),
        new(EngineType.Progress, "progress", "Progress OpenEdge"),
        new(EngineType.QuickBooks, "quickbooks", "QuickBooks"),
        new(EngineType.RedShift, "Redshift", "Amazon RedShift"),
        new(EngineType.Siard, "SIARD", "SIARD File"),
        new(EngineType.Snowflake, "Snowflake", "Snowflake Data Cloud"),
        new(EngineType.Spanner, "spanner", "Google Cloud Spanner"),
        new(EngineType.SqlAzure, "Azure", "Microsoft Azure SQL Database"),
        new(EngineType.AzureSqlHyperscale, "AzureSqlHS", "Microsoft Azure SQL Database Hyperscale"),
        new(EngineType.GuptaSqlBase, "gupta", "Gupta SQLBase"),
        new(EngineType.SQLCE, "SQLCE", "Microsoft SQL Server Compact"),
        new(EngineType.SQLite, "sqlite", "SQLite"),
        new(EngineType.SQLServer, "mssql", "Microsoft SQL Server"),
        new(EngineType.SybaseAsa, "ASA", "SAP Sybase ASA"),
        new(EngineType.SybaseAse, "ASE", "SAP Sybase ASE"),
        new(EngineType.SybaseIq, "IqSybase", "SAP Sybase IQ"),
        new(EngineType.Synapse, "Synapse", "Microsoft Azure Synapse Analytics"),
        new(EngineType.Teradata, "Teradata", "Teradata"),
        new(EngineType.Vertica, "Vertica", "Vertica"),
        new(EngineType.VerticaOdbc, "VerticaOdbc", "Vertica ODBC"),
        new(EngineType.VistaDB, "vistadb", "VistaDB"),
        new(EngineType.Python, "Python", "Python"),
        new(EngineType.SparkSql, "SparkSql", "Spark SQL"),
        new(EngineType.Yellowbrick, "yellowbrick", "Yellowbrick Data Warehouse"),
        new(EngineType.DevNull, "DevNull", "DevNull"),
        new(EngineType.VirtualSeeding, "VirtualSeeding", "Virtual Seeding"),
    ];

    /// <summary>
    /// Characters that force a name to be delimited in ShouldExpand; WhitespaceCharacters returns
    /// this one static array to every engine instance, not a copy.
    /// </summary>
    private static readonly char[] WhitespaceCharacterDefinitions = [' ', '\r', '\n', '\t'];

    /// <summary>
    /// Punctuation and operator characters that make ShouldExpand delimit a name, e.g. a column
    /// named a-b or price%; DelimiterCharacters returns this same shared array.
    /// </summary>
    private static readonly char[] DelimiterCharacterDefinitions = [',', '.', '<', '>', ';', '(', ')', '+', '-', '*', '/', '=', '!', '%', '?', '&', '\'', '#'];

    /// <summary>
    /// Placeholder literals, built once from the Unix epoch, that SqlValue emits for NOT NULL time,
    /// date and date-time columns given a DB null; each is already wrapped in single quotes.
    /// </summary>
    private static readonly string DefaultTimeValue = '\'' + DateTime.UnixEpoch.ToSqlTime(7) + '\'';

    private static readonly string DefaultDateValue = '\'' + DateTime.UnixEpoch.ToSqlDate() + '\'';

    private static readonly string DefaultDateTimeValue = '\'' + DateTime.UnixEpoch.ToSqlDateTime(7, 1, 9999) + '\'';

    /// <summary>
    /// Placeholder for NOT NULL binary columns: one zero byte rendered by Util.Helper.AsBytesHexString
    /// inside single quotes.
    /// </summary>
    private static readonly string DefaultBlobValue = '\'' + Util.Helper.AsBytesHexString(new byte[1]) + '\'';

    /// <summary>
    /// Backing field for EscapeMode; it stays null until assigned, and nothing in this class reads
    /// it apart from that property.
    /// </summary>
    private QuoteEscape? escapeMode;
    /// <summary>
    /// Empty by default, so Indexable reports every column type as indexable unless a derived
    /// engine overrides NonIndexableTypes.
    /// </summary>
    private readonly FrozenSet<ColumnType> nonIndexableTypes = FrozenSet.Create<ColumnType>([]);

    /// <summary>
    /// Creates a new instance of the <see cref="BaseEngine"/> class.
    /// </summary>
    // The double quote that ANSI-style engines delimit identifiers with.
    protected const char QuotationMark = '"';

    // The SQL null literal and the NUL character that engines strip from defaults.
    protected const string NullStr = "NULL";
    protected virtual string SqlNull => NullStr;
    protected const string DBNullCharReplacement = "\0";

    protected BaseEngine()
    {
    }

    /// <summary>
    /// Gets the type of the database engine.
    /// </summary>
    public abstract EngineType Type { get; }

    /// <summary>
    /// Gets the opening delimiter used for identifiers.
    /// </summary>
    public abstract char OpeningDelimiter { get; }

    /// <summary>
    /// Gets the closing delimiter used for identifiers.
    /// </summary>
    public abstract char ClosingDelimiter { get; }

    /// <summary>
    /// Gets a value indicating whether the database engine supports schemas.
    /// </summary>
    public abstract bool SupportsSchemas { get; }

    /// <summary>
    /// Gets the maximum length of an identifier.
    /// </summary>
    public abstract int MaxIdentifierLength { get; }

    /// <summary>
    /// Returns a list of all supported databases.
    /// </summary>
    /// <returns>An array containing the database information.</returns>
    public static DatabaseInfo[] Databases => DatabaseList;

    /// <summary>
    /// Returns information about the specified database engine.
    /// </summary>
    /// <param name="engineType">The type of the database engine.</param>
    /// <returns>A <see cref="DatabaseInfo"/> object that contains the metadata of the specified engine.</returns>
    public static DatabaseInfo GetInfo(EngineType engineType)
    {
        // Uses First, so an engine type with no catalogue entry, such as EngineType.Unknown,
        // throws InvalidOperationException rather than returning null; NameFromType and
        // CodeFromType give a fallback instead.
        return Databases.First(a => a.Type == engineType);
    }

    /// <summary>
    /// Returns the engine type based on the engine name.
    /// </summary>
    /// <param name="engineName">The unique database engine name.</param>
    /// <returns>Engine type based on the engine name.</returns>
    public static EngineType TypeFromName(string engineName)
    {
        // Resolves in three tiers. It first tries a catalogue code such as mssql, then a display
        // name such as Microsoft SQL Server, and only then the switch on the lowercased input,
        // where fixed aliases and StringResolver entries are compared. For example, fb and sql
        // server reach the switch and yield Firebird and SQLServer, and anything unmatched yields
        // EngineType.Unknown. The switch can return OLEDB, which has no catalogue entry, so
        // NameFromType on that result gives the unsupported-engine text.
        return Databases.FirstOrDefault(a => a.Code.EqualsSimple(engineName))?.Type ?? Databases.FirstOrDefault(a => a.Name.EqualsSimple(engineName))?.Type ?? engineName.ToLowerInvariant() switch
        {
            "access" => EngineType.Access,
            var s when s == StringResolver.GetString(1332331280) => EngineType.Access,
            var s when s == StringResolver.GetString(1332331506) => EngineType.SqlAzure,
            var s when s == StringResolver.GetString(1332331474) => EngineType.SqlAzure,
            var s when s == StringResolver.GetString(1332330592) => EngineType.Pervasive,
            var s when s == StringResolver.GetString(1332330840) => EngineType.Pervasive,
            "aps" => EngineType.Aps,
            "advantage" => EngineType.Advantage,
            var s when s == StringResolver.GetString(1332330770) => EngineType.Advantage,
            var s when s == StringResolver.GetString(1332331452) => EngineType.Synapse,
            "cockroachdb" => EngineType.CockroachDB,
            "mssql" or "sql server" => EngineType.SQLServer,
            var s when s == StringResolver.GetString(1332331318) => EngineType.SQLServer,
            "sqlite" => EngineType.SQLite,
            "fb" => EngineType.Firebird,
            "firebird" => EngineType.Firebird,
            "db2" or "db2luw" => EngineType.DB2Luw,
            "db2iseries" => EngineType.DB2iSeries,
            "db2zos" => EngineType.DB2zOS,
            var s when s == StringResolver.GetString(1332331485) => EngineType.SQLCE,
            var s when s == StringResolver.GetString(1332331419) => EngineType.SQLCE,
            var s when s == StringResolver.GetString(1332330522) => EngineType.SQLCE,
            "dbf" => EngineType.DBF,
            var s when s == StringResolver.GetString(1332331464) => EngineType.DBF,
            var s when s == StringResolver.GetString(1332330580) => EngineType.DBF,
            var s when s == StringResolver.GetString(1332330614) => EngineType.DBF,
            var s when s == StringResolver.GetString(1332330694) => EngineType.DBF,
            var s when s == StringResolver.GetString(1332330734) => EngineType.DBF,
            "csv" => EngineType.CSV,
            "mysql" => EngineType.MySQL,
            var s when s == StringResolver.GetString(1332330500) => EngineType.MySQL,
            var s when s == StringResolver.GetString(1332330830) => EngineType.MySQL,
            "mariadb" => EngineType.MariaDB,
            "pg" => EngineType.Postgres,
            var s when s == StringResolver.GetString(1332330532) => EngineType.Postgres,
            "oracle" => EngineType.Oracle,
            var s when s == StringResolver.GetString(1332331324) => EngineType.Oracle,
            "greenplum" => EngineType.Greenplum,
            "informix" => EngineType.Informix,
            "ingres" => EngineType.Ingres,
            "excel" => EngineType.Excel,
            "pervasive" => EngineType.Pervasive,
            "odbc" => EngineType.ODBC,
            var s when s == StringResolver.GetString(1332330714) => EngineType.OLEDB,
            "interbase" => EngineType.Interbase,
            var s when s == StringResolver.GetString(1332330677) => EngineType.Interbase,
            "localdb" => EngineType.LocalDb,
            var s when s == StringResolver.GetString(1332330736) => EngineType.LocalDb,
            "json" => EngineType.Json,
            "quickbooks" => EngineType.QuickBooks,
            "spanner" => EngineType.Spanner,
            var s when s == StringResolver.GetString(1332330765) => EngineType.SybaseAse,
            var s when s == StringResolver.GetString(1332331490) => EngineType.SybaseIq,
            var s when s == StringResolver.GetString(1332330650) => EngineType.SybaseAsa,
            "vistadb" => EngineType.VistaDB,
            "gupta" => EngineType.GuptaSqlBase,
            var s when s == StringResolver.GetString(1332330568) => EngineType.GuptaSqlBase,
            "yellowbrick" => EngineType.Yellowbrick,
            "paradox" => EngineType.Paradox,
            "nexusdb" => EngineType.NexusDB,
            "parquet" => EngineType.Parquet,
            "progress" => EngineType.Progress,
            var s when s == StringResolver.GetString(1332330853) => EngineType.Progress,
            _ => EngineType.Unknown
        };
    }

    /// <summary>
    /// Returns the database engine code used in connection strings.
    /// </summary>
    /// <param name="type">The database engine type.</param>
    /// <returns>The database engine code.</returns>
    public static string CodeFromType(EngineType type)
    {
        // Falls back to the literal Unknown when the type has no catalogue entry, so this never
        // returns null.
        return Databases.FirstOrDefault(a => a.Type == type)?.Code ?? "Unknown";
    }

    /// <summary>
    /// Returns the engine type name based on the engine type.
    /// </summary>
    /// <param name="engineType">Enum definition of the database engine.</param>
    /// <returns>Name of the database engine type.</returns>
    public static string NameFromType(EngineType engineType)
    {
        // Never throws for a missing entry; types outside the catalogue get a label built from the
        // enum value's Description extension.
        return Databases.FirstOrDefault(a => a.Type == engineType)?.Name ?? $"Unsupported Engine ({engineType.Description()})";
    }

    /// <summary>
    /// Returns the engine type based on the connection string provider code.
    /// </summary>
    /// <param name="code">The provider name of the specified connection string.</param>
    /// <returns>Engine type based on the connection string.</returns>
    public static EngineType TypeFromCode(string code)
    {
        // Matches catalogue codes only, with no display-name or alias fallback, so fb here yields
        // Unknown while TypeFromName maps it to Firebird.
        return Databases.FirstOrDefault(a => a.Code.EqualsSimple(code))?.Type ?? EngineType.Unknown;
    }

    /// <summary>
    /// Returns the name of the database engine.
    /// </summary>
    public virtual string Name => NameFromType(Type);

    /// <summary>
    /// Gets a value indicating whether the database engine always uses default encryption.
    /// </summary>
    public virtual bool AlwaysUsesEncryption => false;

    /// <summary>
    /// Gets a value indicating whether the database engine can read views as tables.
    /// </summary>
    public virtual bool CanReadViewsAsTables => false;

    /// <summary>
    /// Gets a value indicating whether the database engine can create new tables.
    /// </summary>
    public virtual bool CanCreateTables => true;

    /// <summary>
    /// Gets a value indicating whether the database engine can truncate tables.
    /// </summary>
    public virtual bool CanTruncateTable => true;

    /// <summary>
    /// Gets value indicating whether the database engine requires storage cleanup.
    /// </summary>
    public virtual bool CanCleanupStorage => true;

    /// <summary>
    /// Gets a value indicating whether the database engine uses embedded column definitions.
    /// </summary>
    public virtual bool SupportsCommentsCreation => false;

    /// <summary>
    /// Gets a value indicating whether the database engine is a data warehouse.
    /// </summary>
    public virtual bool IsDataWarehouse => false;

    /// <summary>
    /// Gets a value indicating the maximum length of an identifier.
    /// </summary>
    public virtual int MaxTableNameLength => MaxIdentifierLength;

    /// <summary>
    /// Gets a value indicating whether the database engine is a streamable engine.
    /// </summary>
    public virtual bool IsStreamable => false;

    /// <summary>
    /// Gets the whitespace characters used by the database engine.
    /// </summary>
    public char[] WhitespaceCharacters => WhitespaceCharacterDefinitions;

    /// <summary>
    /// Gets the delimiter characters used by the database engine.
    /// </summary>
    public char[] DelimiterCharacters => DelimiterCharacterDefinitions;

    /// <summary>
    /// Gets the statement delimiter used by the database engine.
    /// </summary>
    public virtual string StatementDelimiter => ";";

    /// <summary>
    /// Parses the specified string value into a valid default value for the database engine.
    /// </summary>
    /// <param name="value">The default value to parse.</param>
    /// <param name="columnType">The column type.</param>
    /// <returns>A <see cref="DefaultValue"/> object representing the parsed value.</returns>
    public virtual DefaultValue ParseDefaultValue(string value, ColumnType columnType)
    {
        // Starts from an empty default bound to this engine; the base logic decides on the text
        // alone, and columnType is left for overrides.
        var result = new DefaultValue(this);
        // Missing text and the NULL keyword both mean no default, so the returned object carries
        // no literal string.
        if (value.IsNullOrEmpty() || value.EqualsSimple("NULL"))
        {
            return result;
        }

        result.LiteralString = value;
        // Only these two spellings are marked as the current date-time. Any other text, such as
        // another function call, keeps whatever type a new DefaultValue starts with.
        if (value.EqualsAnySimple("now()", "CURRENT_TIMESTAMP"))
        {
            result.Type = DefaultValueType.CurrentDateTime;
        }

        return result;
    }

    /// <summary>
    /// Attempts to convert the given default value to a database specific default value.
    /// </summary>
    /// <param name="defaultValue">The default value to produce the properties for.</param>
    /// <param name="columnType">The column type.</param>
    /// <returns>The database specific default value or an empty string if can't convert.</returns>
    public virtual string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
    {
        var sanitized = defaultValue.Clone(this);

        // Only a non-null, non-empty literal clone is considered; every other case yields an empty
        // string.
        if (sanitized != null && sanitized.IsLiteral && !sanitized.Empty)
        {
            // Wrapping brackets are trimmed before the test, so a literal that is only wrapped is
            // judged by its inner text.
            sanitized.LiteralString = Util.Helper.TrimWrappingBrackets(sanitized.LiteralString);
            // Text that still holds the parentheses checked by ContainsSimple is treated as an
            // expression and gives an empty string. Otherwise the caller's original literal text
            // is returned, not the trimmed copy.
            return sanitized.IsLiteral && sanitized.LiteralString.ContainsSimple('(', ')') ? string.Empty : defaultValue.LiteralString;
        }

        return string.Empty;
    }

    /// <summary>
    /// Returns an equivalent <see cref="ColumnDataType"/>, after optionally taking into consideration available database <paramref name="attributes"/>.
    /// </summary>
    /// <param name="dataType">The data type to check.</param>
    /// <param name="attributes">Optional database attributes.</param>
    /// <returns>An equivalent <see cref="ColumnDataType"/>.</returns>
    public virtual ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
    {
        // The base form only retags the type for this engine through CloneAs. Engines override it
        // to adjust sizes or substitute types, and ColumnDefaultMapping calls it after most
        // remaps.
        return dataType.CloneAs(Type);
    }

    /// <summary>
    /// Produces a default database specific conversion <see cref="ColumnDataType"/> for the given <paramref name="dataType"/>, after optionally taking into consideration available database <paramref name="attributes"/>.
    /// </summary>
    /// <param name="dataType">The data type to convert.</param>
    /// <param name="attributes">Optional database attributes.</param>
    /// <returns>The default database specific equivalent <see cref="ColumnDataType"/> or self if none is available.</returns>
    public ColumnDataType ColumnDefaultMapping(ColumnDataType dataType, DatabaseAttributes? attributes = null)
    {
        // Copies the incoming type onto a new descriptor for this engine. The cases below edit
        // that copy, and a type with no case comes back as the copy without going through
        // SanitizedDataType.
        var result = new ColumnDataType(Type).Use(dataType);
        switch (dataType.ColumnType)
        {
            // Unsigned 64-bit becomes DECIMAL(10,0) in the base mapping.
            case ColumnType.UI8:
                result.ColumnType = ColumnType.DECIMAL;
                result.Precision = 10;
                result.Scale = 0;
                result = SanitizedDataType(result, attributes);
                break;
            // DOUBLE keeps its type but loses precision and scale, and it skips SanitizedDataType.
            case ColumnType.DOUBLE:
                result.ClearSizes();
                break;
            case ColumnType.FLOAT:
                // A precision of -1 means unspecified and keeps FLOAT. For example, FLOAT(53)
                // becomes a sanitized DOUBLE, while FLOAT(10) or a FLOAT with no precision becomes
                // a size-less FLOAT returned without sanitizing.
                if (result.Precision != -1 && result.PrecisionIsLarger(24))
                {
                    result.ColumnType = ColumnType.DOUBLE;
                    result = SanitizedDataType(result, attributes);
                }
                else
                {
                    result.ColumnType = ColumnType.FLOAT;
                    result.ClearSizes();
                }

                break;
            case ColumnType.FLOAT_binprecision:
                // Uses the same 24 threshold as FLOAT but without the -1 guard, and both branches
                // go through SanitizedDataType with the precision still set.
                if (result.PrecisionIsLarger(24))
                {
                    result.ColumnType = ColumnType.DOUBLE;
                    result = SanitizedDataType(result, attributes);
                }
                else
                {
                    result.ColumnType = ColumnType.FLOAT;
                    result = SanitizedDataType(result, attributes);
                }

                break;
            // Money types map to exact decimals of fixed size: MONEY_FRAC2 to DECIMAL(19,2),
            // MONEY_FRAC4 to DECIMAL(19,4), and SMALLMONEY_mssql below to DECIMAL(10,4).
            case ColumnType.MONEY_FRAC2:
                result.ColumnType = ColumnType.DECIMAL;
                result.Precision = 19;
                result.Scale = 2;
                result = SanitizedDataType(result, attributes);
                break;
            case ColumnType.MONEY_FRAC4:
                result.ColumnType = ColumnType.DECIMAL;
                result.Precision = 19;
                result.Scale = 4;
                result = SanitizedDataType(result, attributes);
                break;
            case ColumnType.SMALLMONEY_mssql:
                result.ColumnType = ColumnType.DECIMAL;
                result.Precision = 10;
                result.Scale = 4;
                result = SanitizedDataType(result, attributes);
                break;
            // Durations become a DOUBLE with sizes cleared before sanitizing.
            case ColumnType.TIMESPAN:
                result.ColumnType = ColumnType.DOUBLE;
                result.ClearSizes();
                result = SanitizedDataType(result, attributes);
                break;
            // Bit strings become bytes by rounding the bit length up to whole bytes. For example,
            // VARBIT(12) and VARBIT(16) both give VARBINARY(2), and an unset precision of -1
            // becomes 0.
            case ColumnType.VARBIT:
                result.ColumnType = ColumnType.VARBINARY;
                result.Precision = (int)Math.Ceiling(result.Precision / 8.0);
                result = SanitizedDataType(result, attributes);
                break;
            // GUIDs are stored as text; 36 characters fits the hyphenated form of 32 hex digits
            // plus four hyphens.
            case ColumnType.GUID:
                result.ColumnType = ColumnType.VARCHAR;
                result.Precision = 36;
                result = SanitizedDataType(result, attributes);
                break;
            // INTERVAL is retagged as TIMESPAN and sanitized directly. It does not pass through
            // the TIMESPAN case above, so the base mapping does not turn it into DOUBLE.
            case ColumnType.INTERVAL:
                result.ColumnType = ColumnType.TIMESPAN;
                result = SanitizedDataType(result, attributes);
                break;
            // SQLVARIANT values fall back to unbounded Unicode text.
            case ColumnType.SQLVARIANT:
                result.ColumnType = ColumnType.NVARCHARMAX_mssql;
                result = SanitizedDataType(result, attributes);
                break;
            // Oracle RAW becomes VARBINARY and keeps whatever sizes were copied from the source
            // type.
            case ColumnType.RAW_ora:
                result.ColumnType = ColumnType.VARBINARY;
                result = SanitizedDataType(result, attributes);
                break;
            // Both row-id kinds become fixed CHAR(18).
            case ColumnType.ROWID_ora:
            case ColumnType.UROWID_ora:
                result.ColumnType = ColumnType.CHAR;
                result.Precision = 18;
                result = SanitizedDataType(result, attributes);
                break;
        }

        // The result is always tagged with this engine's Type, whether or not a case matched.
        return result;
    }

    /// <summary>
    /// Gets a value indicating a set of column types that cannot be indexed.
    /// </summary>
    public virtual FrozenSet<ColumnType> NonIndexableTypes => nonIndexableTypes;

    /// <summary>
    /// Returns a value indicating whether the specified column type is indexable.
    /// </summary>
    /// <param name="type">The column type.</param>
    /// <returns>true if indexable; false otherwise.</returns>
    public bool Indexable(ColumnType type)
    {
        // A type is indexable exactly when it is absent from NonIndexableTypes, so overriding that
        // property is enough to change this check.
        return !NonIndexableTypes.Contains(type);
    }

    /// <summary>
    /// Escapes the specified string: NUL characters are dropped and single quotes doubled, so
    /// it's becomes it''s.
    /// </summary>
    /// <param name="value">The string to escape.</param>
    /// <returns>An escaped string.</returns>
    [return: NotNullIfNotNull("value")]
    public virtual string? Escape(string? value)
    {
        return value?.Replace(DBNullCharReplacement, string.Empty, StringComparison.Ordinal).Replace("'", "''", StringComparison.OrdinalIgnoreCase);
    }

    /// <summary>
    /// Escapes the specified string. Drops NUL characters, doubles backslashes and single quotes.
    /// </summary>
    /// <param name="value">The string to escape.</param>
    /// <returns>An escaped string.</returns>
    [return: NotNullIfNotNull("value")]
    protected static string? EscapeBackslashAndQuote(string? value)
    {
        return value?.Replace(DBNullCharReplacement, string.Empty, StringComparison.Ordinal).Replace(@"\", @"\\", StringComparison.Ordinal).Replace("'", "''", StringComparison.Ordinal);
    }

    /// <summary>
    /// Gets or sets the escape mode to use.
    /// </summary>
    public virtual QuoteEscape? EscapeMode
    {
        get => escapeMode;
        set => escapeMode = value;
    }

    /// <summary>
    /// Returns a validated and sanitized literal value which can be used directly in queries.
    /// </summary>
    /// <param name="literal">The DB specific literal.</param>
    /// <returns>The validated and sanitized DB specific literal or null if the value couldn't be validated.</returns>
    /// <remarks>
    /// This method has limited application and is only useful where the source of input is some pre-defined set of
    /// values (for ex. in DataSet file).
    /// </remarks>
    protected static string? SanitizedLiteralValue(string? literal)
    {
        // Accepts two shapes: a quoted string literal, plain or N-prefixed, returned as is, or
        // text that decimal.TryParse accepts under the invariant culture. For example, N'abc' and 12
        // pass unchanged, while abc or an unquoted date return null. The text between the quotes
        // is not inspected.
        return literal switch
        {
            null => null,
            _ when literal.EndsWithSimple("'") && (literal.StartsWithSimple("N'") || literal.StartsWithSimple("'")) => literal,
            _ => decimal.TryParse(literal, NumberStyles.Number, CultureInfo.InvariantCulture, out _) ? literal : null,
        };
    }

    /// <summary>
    /// Returns a valid DB specific literal depending on the specified column type.
    /// </summary>
    /// <remarks>
    /// If value is array of <see cref="byte"/>, it will be converted to string.
    /// </remarks>
    /// <param name="dataType">The data type.</param>
    /// <param name="notNull">A value indicating whether the column is NOT NULL.</param>
    /// <param name="value">Value to encode based on the provided column type.</param>
    /// <returns>A DB specific literal value from the provided value.</returns>
    public virtual string SqlValue(SimpleDataType dataType, bool notNull, object? value)
    {
        // Encoding depends only on dataType.Type and the runtime shape of value. Escape and the
        // SQLite check are the only engine-specific parts of this base version.
        var type = dataType.Type;
        // A DB null becomes NULL for nullable columns. For NOT NULL columns, a placeholder of the
        // right kind is emitted instead, so the row still satisfies the constraint.
        if (value.IsDbNull())
        {
            if (!notNull)
            {
                return "NULL";
            }

            // The arms are tried in order, so a type that matches several helpers takes the first
            // one. For example, a numeric type gets 0 before the text or date arms are tried, and
            // BOOLEAN gets b'0' only if no earlier helper claims it.
            return type switch
            {
                _ when type.IsNumber() => "0",
                _ when type.IsText() => "''",
                _ when type.IsTime() => DefaultTimeValue,
                _ when type.IsDate() => DefaultDateValue,
                _ when type.IsDateTime() => DefaultDateTimeValue,
                ColumnType.BOOLEAN => "b'0'",
                _ when type.IsBinaryOrBlob() => Type == EngineType.SQLite ? "x''" + DefaultBlobValue : DefaultBlobValue ?? string.Empty,
                _ when type.IsGeo() => "'{}'",
                ColumnType.HIERARCHYID => "'/'",
                ColumnType.XML => "'<root>value</root>'",
                _ => "''"
            };
        }

        // An empty string can't be read as a number, so the numeric branches turn it into NULL,
        // even for NOT NULL columns; the text branches keep it as ''.
        var isEmptyString = value is string { Length: 0 };

        switch (type)
        {
            case ColumnType.UI1:
            case ColumnType.I1:
            case ColumnType.I2:
            case ColumnType.UI2:
            case ColumnType.I3:
            case ColumnType.UI3:
            case ColumnType.I4:
            case ColumnType.UI4:
            case ColumnType.I8:
            case ColumnType.YEAR: // long
                // A TimeSpan in an integer column is written as its whole seconds, truncated: 1
                // minute 30.9 seconds gives 90.
                if (value is TimeSpan span)
                {
                    return ((int)span.TotalSeconds).ToString();
                }

                // Other values go through Convert.ToInt64, which throws on text that isn't an
                // integer.
                return !isEmptyString ? Convert.ToInt64(value).ToString() : "NULL";
            // UI8 uses Convert.ToUInt64 so values above long.MaxValue keep their full range.
            case ColumnType.UI8: // ulong
                return !isEmptyString ? Convert.ToUInt64(value).ToString() : "NULL";
            case ColumnType.FLOAT: // float
                if (isEmptyString)
                {
                    return "NULL";
                }

                // A float is formatted with the invariant culture. Any other value is converted
                // with ToString and its commas turned into dots, so 3,5 from a comma-decimal
                // source becomes 3.5.
                return value is float f
                    ? f.ToString(CultureInfo.InvariantCulture)
                    : value.ToString()!.Replace(',', '.');
            case ColumnType.DOUBLE: // double
                if (isEmptyString)
                {
                    return "NULL";
                }

                return value is double d
                    ? d.ToString(CultureInfo.InvariantCulture)
                    : value.ToString()!.Replace(',', '.');
            // Decimal and money types follow the same rule as FLOAT and DOUBLE: invariant
            // formatting for decimal values and comma-to-dot replacement for anything else.
            case ColumnType.DECIMAL: // decimal
            case ColumnType.MONEY_FRAC4: // decimal
            case ColumnType.MONEY_FRAC2: // decimal
            case ColumnType.SMALLMONEY_mssql: // decimal
                if (isEmptyString)
                {
                    return "NULL";
                }

                return value is decimal de
                    ? de.ToString(CultureInfo.InvariantCulture)
                    : value.ToString()!.Replace(',', '.');
            // Dates and times become quoted text from the ToSql extensions. TIME and the date-time
            // types pass the column Precision, and DATE does not.
            case ColumnType.TIME: // DateTime as H:mm:ss
                return '\'' + value.ToSqlTime(dataType.Precision) + '\'';
            case ColumnType.DATE: // DateTime as yyyy-MM-dd
                return '\'' + value.ToSqlDate() + '\'';
            case ColumnType.DATETIME: // DateTime as yyyy-MM-dd HH:mm:ss.126 or yyyy-MM-dd HH:mm:ss.999
            case ColumnType.DATETIME2_mssql: // DateTime as yyyy-MM-dd HH:mm:ss.126 or yyyy-MM-dd HH:mm:ss.999
            case ColumnType.TIMESTAMP: // DateTime as yyyy-MM-dd HH:mm:ss
            case ColumnType.SMALLDATETIME_mssql: // DateTime as yyyy-MM-dd HH:mm:ss
            case ColumnType.TIMESTAMP_WITH_TZ: // DateTime as yyyy-MM-dd HH:mm:ss
                return '\'' + value.ToSqlDateTime(dataType.Precision) + '\'';
            // Numbers for INTERVAL are read as seconds and turned into a TimeSpan, e.g. 90 or 90.0
            // becomes 00:01:30; other values are left as they are.
            case ColumnType.INTERVAL: // int
                switch (value)
                {
                    case double seconds:
                        value = TimeSpan.FromSeconds(seconds);

                        break;
                    case { } when value.IsNumber():
                        value = TimeSpan.FromSeconds(Convert.ToDouble(value));

                        break;
                }

                // Anything that isn't a TimeSpan by now, such as a preformatted string, is escaped
                // and quoted as text.
                if (value is not TimeSpan timeSpan)
                {
                    return '\'' + Escape(value.ToString())! + '\'';
                }

                // The c (constant) format gives [-][d.]hh:mm:ss[.fffffff], so 1 day and 2 hours
                // prints as '1.02:00:00'.
                return $"'{timeSpan:c}'";
            case ColumnType.CHAR: // string
            case ColumnType.VARCHAR: // string
            case ColumnType.VARCHARMAX_mssql: // string
            case ColumnType.NCHAR: // string
            case ColumnType.NVARCHAR: // string
            case ColumnType.NVARCHARMAX_mssql: // string
            case ColumnType.TEXT: // string
            case ColumnType.TINYTEXT_mysql:
            case ColumnType.MEDIUMTEXT_mysql:
            case ColumnType.LONGTEXT_mysql:
            case ColumnType.NTEXT: // string
            case ColumnType.SQLVARIANT: // string
            case ColumnType.HIERARCHYID: // string
            case ColumnType.GEOGRAPHY: // string
            case ColumnType.GEOMETRY: // string
            case ColumnType.XML: // string
            case ColumnType.LONG_ora: // string
            case ColumnType.LONG_RAW_ora: // string
                // Byte arrays in text columns are decoded as UTF-8 first. Every other value uses
                // ToString, then this engine's Escape, then single quotes.
                return '\'' + Escape(value is not byte[] bytes ? value.ToString()! : Encoding.UTF8.GetString(bytes)) + '\'';
            case ColumnType.BIT: // bool
            {
                // A string is parsed with ToBoolNullable, and only a true result gives b'1', so a
                // string that isn't a recognized boolean yields 0. Any other value is converted to
                // int, where zero gives 0 and any nonzero number gives b'1'.
                return value is string strBit ? strBit.ToBoolNullable() == true ? "b'1'" : "0" : Convert.ToInt32(value) == 0 ? "0" : "b'1'";
            }
            case ColumnType.BOOLEAN:
                // Only a true result yields TRUE; false, null and unrecognized values all give
                // FALSE.
                return value.ToBoolNullable() == true ? "TRUE" : "FALSE";
            case ColumnType.BINARY: // byte[]
            case ColumnType.VARBINARY: // byte[]
            case ColumnType.VARBINARYMAX_mssql: // byte[]
            case ColumnType.IMAGE_mssql: // byte[]
            case ColumnType.BLOB: // byte[]
            case ColumnType.TINYBLOB_mysql:
            case ColumnType.MEDIUMBLOB_mysql:
            case ColumnType.LONGBLOB_mysql:
            case ColumnType.TIMESTAMP_BIN: // computed
            case ColumnType.RAW_ora:
                // Util.Helper.AsBytes supplies the bytes to encode. SQLite gets an x-prefixed quoted
                // hex blob literal, and other engines get the quoted hex string alone.
                var set = Util.Helper.AsBytes(value);
                return Type != EngineType.SQLite ? $"'{set.AsBytesHexString()}'" : $"x'{set.AsBytesHexString()}'";
            // The value is normalized through ToGuid and written quoted.
            case ColumnType.GUID:
                return $"'{value.ToGuid()}'";
            default:
                // Any type not listed falls back to escaped, quoted text.
                return '\'' + Escape(value.ToString())! + '\'';
        }
    }

    /// <summary>
    /// Returns a string that represents the current database engine.
    /// </summary>
    /// <returns>String that represents the current object.</returns>
    public override string ToString()
    {
        // Calls NameFromType directly, not the virtual Name, so overriding Name does not change
        // this output.
        return NameFromType(Type);
    }

    /// <summary>
    /// Returns a version of the provided identifier adjusted by specific engine rules.
    /// </summary>
    /// <param name="name">The identifier name to adjust.</param>
    /// <param name="metaType">The metadata type of the identifier.</param>
    /// <returns>An equivalent identifier name which can be used as a db object name.</returns>
    protected virtual string SanitizedIdentifierText(string name, MetadataObjectType? metaType = null)
    {
        // Hook for engine-specific renaming. The base keeps the text unchanged, and Sanitized
        // applies quote stripping and the length limit afterwards.
        return name;
    }

    /// <summary>
    /// Returns a version of the provided <paramref name="originalName"/> adjusted according to the specific engine naming rules.
    /// </summary>
    /// <remarks>
    /// Qualified naming occurs when name contains schema in format schema.name.
    /// </remarks>
    /// <param name="originalName">The original qualified name to adjust.</param>
    /// <param name="defaultSchema">The default schema to use.</param>
    /// <param name="maxIdentifierLength">Maximum length of an identifier. If not specified the engine default for the relevant
    /// type in question, or the general engine value is used.</param>
    /// <returns>An equivalent name consisting of schema and name which can be used as a db object name.</returns>
    public QualifiedName Sanitized(QualifiedName originalName, string defaultSchema = "", int maxIdentifierLength = -1)
    {
        // The object name is always sanitized. The schema is sanitized only when the engine
        // supports schemas and the name has a parent; otherwise defaultSchema is used as given,
        // unsanitized. For example, on an engine without schemas, dbo.Orders becomes defaultSchema
        // plus Orders.
        var name = Sanitized(originalName.Name, maxIdentifierLength, null);
        return new QualifiedName(SupportsSchemas && originalName.HasParent() ? Sanitized(originalName.Parent, maxIdentifierLength, null) : defaultSchema, name);
    }

    /// <summary>
    /// Returns a version of the provided <paramref name="originalName"/> adjusted according to the specific engine naming rules.
    /// </summary>
    /// <param name="originalName">The original name to adjust.</param>
    /// <param name="maxIdentifierLength">Maximum length of an identifier. If not specified the engine default for the relevant
    /// type in question, or the general engine value is used.</param>
    /// <param name="metaType">The metadata type of the identifier.</param>
    /// <returns>An equivalent name which can be used as a db object name.</returns>
    public virtual string Sanitized(string originalName, int maxIdentifierLength = -1, MetadataObjectType? metaType = null)
    {
        // The engine hook runs first, then double quotes are removed, then the text is cut to
        // length, so removed quotes don't count toward the limit.
        var sanitized = SanitizedIdentifierText(originalName, metaType);
        // -1 means the engine-wide MaxIdentifierLength; any other value, including 0, is passed to
        // ShortenedTo as given.
        var max = maxIdentifierLength == -1 ? MaxIdentifierLength : maxIdentifierLength;
        return sanitized.Replace("\"", string.Empty).ShortenedTo(max);
    }

    /// <summary>
    /// Returns the specified database object name if it's escaped, otherwise the name is escaped with database specific escape characters.
    /// </summary>
    /// <param name="name">Database object name.</param>
    /// <returns>The specified or the escaped name depending on its current state.</returns>
    public string ExpandedIfNeeded(string name)
    {
        // Wraps the name in this engine's delimiters only when ShouldExpand says so; a name
        // already wrapped is returned unchanged.
        return ShouldExpand(name) ? QualifiedName.AlwaysDelimited(name, OpeningDelimiter, ClosingDelimiter) : name;
    }

    /// <summary>
    /// Returns a value indicating whether the given name should be expanded - that is, whether it's qualified or not,
    /// adapted to the engine builder. The given name may contain spaces and keywords - unlike the behavior of the
    /// builder.
    /// </summary>
    /// <param name="name">Original name to test.</param>
    /// <returns>true if it's qualified; false otherwise.</returns>
    public bool ShouldExpand(string name)
    {
        // A name is left alone when it is already delimited, or when it is a plain identifier that
        // isn't a reserved word.
        return !IsDelimited(name) && NeedsDelimiters(name);

        bool IsDelimited(string? name)
        {
            // A name counts as wrapped when it has at least two characters, the opening delimiter
            // first and the closing delimiter last; the characters between them are not checked.
            return name?.Length >= 2 && name[0] == OpeningDelimiter && name[^1] == ClosingDelimiter;
        }

        bool NeedsDelimiters(string? name)
        {
            // A plain identifier is non-blank, starts with a letter and holds only letters, digits
            // and underscores, with no delimiter punctuation, whitespace or stray identifier-quote
            // characters. Anything else needs delimiters, and so does a plain name found,
            // uppercased, in this engine's reserved words. For example, Col_1 stays as is, while
            // 1st, my col and a-b get delimited.
            return !(!name.IsNullOrWhiteSpace() && char.IsLetter(name[0]) && name.IndexOfAny(DelimiterCharacters) < 0 && name.IndexOf(OpeningDelimiter) <= 0 && (name.IndexOf(ClosingDelimiter) <= -1 || name.IndexOf(ClosingDelimiter) >= name.Length - 1) && name.IndexOfAny(WhitespaceCharacters) < 0 && !name.Any(a => a != '_' && !char.IsLetterOrDigit(a))) || DatabaseReservedWords.Get(Type).Contains(name.ToUpperInvariant());
        }
    }

    /// <summary>
    /// Returns the specified database object name if it's escaped, otherwise the name is escaped with database specific escape characters.
    /// </summary>
    /// <param name="name">Fully qualified database object name.</param>
    /// <returns>The specified or the escaped name depending on its current state.</returns>
    public string? ExpandedIfNeeded(ObjectName? name)
    {
        // Null or empty names give null. Otherwise each part is expanded separately and rejoined
        // with dots, so only the parts that need it are delimited; with bracket delimiters, dbo
        // plus my table gives dbo.[my table].
        return name?.IsEmpty() != false ? null : string.Join(".", name.GetParts().Select(ExpandedIfNeeded));
    }

    /// <summary>
    /// Returns the specified database object name if it's escaped, otherwise the name is escaped with database specific escape characters.
    /// </summary>
    /// <param name="name">Fully qualified database object name.</param>
    /// <returns>The specified or the escaped name depending on its current state.</returns>
    public string? ExpandedIfNeeded(FullyQualifiedName? name)
    {
        // Same rule as the ObjectName overload, applied to every part of a fully qualified name.
        return name?.IsEmpty() != false ? null : string.Join(".", name.GetParts().Select(ExpandedIfNeeded));
    }

    /// <summary>
    /// Returns a value indicating whether the specified database object names are matched taking into consideration the engine type.
    /// </summary>
    /// <param name="a">First object name.</param>
    /// <param name="b">Second object name.</param>
    /// <returns>true if they match; false otherwise.</returns>
    public bool NamesMatch(FullyQualifiedName a, FullyQualifiedName b)
    {
        // Each side's unquoted parts are uppercased with the invariant culture, so case
        // differences between the two names are ignored.
        var partsA = a.UnquotedParts(u => u.ToUpperInvariant());
        var partsB = b.UnquotedParts(u => u.ToUpperInvariant());
        // Names with different part counts never match; no default schema is filled in, so Orders
        // and dbo.Orders differ.
        if (partsA.Length != partsB.Length)
        {
            return false;
        }

        // Parts are compared position by position with ordinal string equality after uppercasing.
        for (var i = 0; i < partsA.Length; i++)
        {
            if (partsA[i] != partsB[i])
            {
                return false;
            }
        }

        // Also reached when both names have no parts.
        return true;
    }
}
