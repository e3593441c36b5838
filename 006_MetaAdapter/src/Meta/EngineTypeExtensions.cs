/*
 * Sorts engine types into fixed groups held in frozen sets and answers membership questions about
 * them. It also maps a type to its engine kind and builds the matching engine object. Most groups
 * are written out directly, but several are spread from earlier ones (base, untestable, local,
 * file, folder, ODBC, server, single-worker), so those sets share members by construction.
 * Capability groups such as SSL, charset overriding and authentication are filled once from
 * SupportedEngines when the type is initialized. Checks on IEngine read its Type and test the same
 * sets.
 */
using System.Collections.Frozen;
using Meta.Engines;
using Meta.Interfaces;

namespace Meta;

/// <summary>
///     Extension methods to get general information about an EngineType, since they are such primitive enumerations
/// </summary>
public static class EngineTypeExtensions
{
    /// <summary>
    /// Static fields initialize in textual order. That order matters only for sets built by
    /// spreading another set, which must stay below their source.
    /// </summary>
    private static readonly FrozenSet<EngineType> Db2EngineSet = [EngineType.DB2Luw, EngineType.DB2iSeries, EngineType.DB2zOS];

    private static readonly FrozenSet<EngineType> MySqlEngineSet =
        [EngineType.MariaDB, EngineType.MySQL, EngineType.MySqlConnector];

    private static readonly FrozenSet<EngineType> OracleEngineSet = [EngineType.Oracle];
    private static readonly FrozenSet<EngineType> PostgresEngineSet = [EngineType.Postgres];
    private static readonly FrozenSet<EngineType> VerticaEngineSet = [EngineType.Vertica, EngineType.VerticaOdbc];

    public static bool IsFabricEngine(this EngineType item)
    {
        return FabricEngineSet.Contains(item);
    }

    public static bool IsDb2Engine(this EngineType item)
    {
        return Db2EngineSet.Contains(item);
    }

    public static bool IsMySqlEngine(this EngineType item)
    {
        return MySqlEngineSet.Contains(item);
    }

    public static bool IsOracleEngine(this EngineType item)
    {
        return OracleEngineSet.Contains(item);
    }

    public static bool IsPostgresEngine(this EngineType item)
    {
        return PostgresEngineSet.Contains(item);
    }

    public static bool IsVerticaEngine(this EngineType item)
    {
        return VerticaEngineSet.Contains(item);
    }

    /// <summary>
    /// A null type is never a Synapse engine; otherwise the non-null overload decides.
    /// </summary>
    public static bool IsSynapseEngine(this EngineType? item)
    {
        return item != null && IsSynapseEngine((EngineType)item);
    }

    public static bool IsSynapseEngine(this EngineType item)
    {
        return SynapseEngineSet.Contains(item);
    }

    public static bool IsSqlServerEngine(this EngineType item)
    {
        return SqlServerEngineSet.Contains(item);
    }

    public static bool IsOdbcEngine(this EngineType item)
    {
        return OdbcDriverEngineSet.Contains(item);
    }

    /// <summary>
    /// The X64 and X86 groups are separate lists; a type in neither is treated as limited to no
    /// platform here.
    /// </summary>
    public static bool IsLimitedToX64(this EngineType item)
    {
        return X64OnlyEngineSet.Contains(item);
    }

    public static bool IsLimitedToX86(this EngineType item)
    {
        return X86OnlyEngineSet.Contains(item);
    }

    public static bool IsSpannerEngine(this EngineType item)
    {
        return SpannerEngineSet.Contains(item);
    }

    private static readonly FrozenSet<EngineType> OdbcDriverEngineSet = [EngineType.ODBC, EngineType.VerticaOdbc];

    private static readonly FrozenSet<EngineType> SynapseEngineSet =
        [EngineType.Synapse, EngineType.SynapseDw, EngineType.SynapseServerless];

    private static readonly FrozenSet<EngineType> SqlServerEngineSet = [EngineType.SqlAzure, EngineType.SQLServer];
    private static readonly FrozenSet<EngineType> FabricEngineSet = [EngineType.FabricLakehouse, EngineType.FabricWarehouse];
    private static readonly FrozenSet<EngineType> SpannerEngineSet = [EngineType.Spanner, EngineType.SpannerEmulator];
    private static readonly FrozenSet<EngineType> X64OnlyEngineSet = [EngineType.SQLServer, EngineType.SqlServerXpress];

    private static readonly FrozenSet<EngineType> X86OnlyEngineSet =
        [EngineType.AccessOledb, EngineType.Firebird, EngineType.VistaDB];

    /// <summary>
    /// The spreads below read fields that must already be set. Moving a set above the one it
    /// spreads would read null during type initialization and make the initializer throw.
    /// </summary>
    private static readonly FrozenSet<EngineType> BaseEngineSet = [EngineType.SpannerEmulator];

    /// <summary>
    /// The untestable set includes every base engine, here SpannerEmulator, plus DevNull and
    /// VirtualSeeding.
    /// </summary>
    private static readonly FrozenSet<EngineType> UntestableEngineSet = [.. BaseEngineSet, EngineType.DevNull, EngineType.VirtualSeeding];

    private static readonly FrozenSet<EngineType> LocalEngineSet =
        [.. UntestableEngineSet, EngineType.Access, EngineType.DBF, EngineType.Excel, EngineType.Paradox, EngineType.Siard];

    /// <summary>
    /// The file and folder sets both start from the local set, so every local engine, and also
    /// Parquet, is in both; only Avro is folder-only.
    /// </summary>
    private static readonly FrozenSet<EngineType> FileEngineSet = [.. LocalEngineSet, EngineType.CSV, EngineType.Json, EngineType.Parquet];
    private static readonly FrozenSet<EngineType> FolderEngineSet = [.. LocalEngineSet, EngineType.Avro, EngineType.Parquet];
    /// <summary>
    /// Goes through the BaseEngines property, which returns BaseEngineSet, and that field is
    /// already set at this point.
    /// </summary>
    private static readonly FrozenSet<EngineType> OdbcEngineSet = [.. BaseEngines, EngineType.ODBC, EngineType.VerticaOdbc];

    private static readonly FrozenSet<EngineType> ServerEngineSet = [..
        BaseEngines,
        EngineType.Aps,
        EngineType.Db2ExpressC,
        EngineType.DB2Luw,
        EngineType.DB2iSeries,
        EngineType.DB2zOS,
        EngineType.MariaDB,
        EngineType.MySQL,
        EngineType.MySqlConnector,
        EngineType.Oracle,
        EngineType.Postgres,
        EngineType.Vertica,
        EngineType.VerticaOdbc,
        EngineType.ArkcaseBackup,
        EngineType.CockroachDB,
        EngineType.Greenplum,
        EngineType.RedShift,
        EngineType.FabricLakehouse,
        EngineType.FabricWarehouse,
        EngineType.BigQuery,
        EngineType.Synapse,
        EngineType.SynapseDw,
        EngineType.SynapseServerless,
        EngineType.AzureSqlHyperscale,
        EngineType.SqlAzure,
        EngineType.SQLServer,
        EngineType.SqlServerXpress,
        EngineType.SybaseAse,
        EngineType.SybaseIq,
        EngineType.QuickBooks,
        EngineType.Netezza,
        EngineType.Teradata,
        EngineType.Pervasive,
        EngineType.DataFlex,
        EngineType.NexusDB,
        EngineType.Firebird,
        EngineType.Interbase,
        EngineType.NuoDb,
        EngineType.GuptaSqlBase,
        EngineType.FileMaker,
        EngineType.Ingres,
        EngineType.Informix,
        EngineType.SparkSql,
        EngineType.Databricks,
        EngineType.Snowflake,
        EngineType.Yellowbrick,
        EngineType.SAPHana,
        EngineType.Progress,
        EngineType.Spanner,
        EngineType.AccessOdbc,
        EngineType.AccessOledb,
        EngineType.LocalDb
    ];

    /// <summary>
    /// The archival and storage sets are standalone lists, not spreads of other sets.
    /// </summary>
    private static readonly FrozenSet<EngineType> ArchivalEngineSet = [EngineType.ArkcaseBackup, EngineType.Parquet];

    private static readonly FrozenSet<EngineType> NonTransactionableEngineSet =
    [
        EngineType.AccessOledb, EngineType.AccessOdbc, EngineType.DBF, EngineType.Excel, EngineType.Siard,
        EngineType.Firebird
    ];

    private static readonly FrozenSet<EngineType> StorageEngineSet =
    [
        EngineType.Access,
        EngineType.AccessOdbc,
        EngineType.AccessOledb,
        EngineType.DBF,
        EngineType.Excel,
        EngineType.Siard,
        EngineType.Parquet
    ];

    /// <summary>
    /// These properties hand out the shared sets; a FrozenSet cannot be changed, so callers cannot
    /// alter the groups.
    /// </summary>
    public static FrozenSet<EngineType> BaseEngines => BaseEngineSet;

    public static FrozenSet<EngineType> UntestableEngines => UntestableEngineSet;

    public static FrozenSet<EngineType> FileEngines => FileEngineSet;

    public static FrozenSet<EngineType> FolderEngines => FolderEngineSet;

    public static FrozenSet<EngineType> OdbcEngines => OdbcEngineSet;

    public static FrozenSet<EngineType> ServerEngines => ServerEngineSet;

    /// <summary>
    /// Checks run in the order file, folder, ODBC, server, and the first match wins. Parquet is in
    /// both the file and folder sets and gives FileBased, while Avro gives FolderBased. VerticaOdbc
    /// is in both the ODBC and server sets and gives OdbcBased. SpannerEmulator, a base engine
    /// present in every spread set, gives FileBased. A type in none of the sets gives Unknown.
    /// </summary>
    public static EngineKind ToEngineKind(this EngineType engineType)
    {
        if (FileEngines.Contains(engineType))
        {
            return EngineKind.FileBased;
        }

        if (FolderEngines.Contains(engineType))
        {
            return EngineKind.FolderBased;
        }

        if (OdbcEngines.Contains(engineType))
        {
            return EngineKind.OdbcBased;
        }

        if (ServerEngines.Contains(engineType))
        {
            return EngineKind.ServerBased;
        }

        return EngineKind.Unknown;
    }

    /// <summary>
    /// Tests the server set directly rather than going through ToEngineKind, so VerticaOdbc counts
    /// as server-based here even though its kind is OdbcBased.
    /// </summary>
    public static bool IsServerBased(this IEngine engine)
    {
        return ServerEngines.Contains(engine.Type);
    }

    public static bool IsArchival(this IEngine engine)
    {
        return ArchivalEngineSet.Contains(engine.Type);
    }

    /// <summary>
    /// The result of SupportedEngines is copied into a frozen set once, at type initialization.
    /// </summary>
    private static readonly FrozenSet<EngineType> SslEngineSet = [.. SupportedEngines.SupportSslEngines()];

    public static FrozenSet<EngineType> SupportSslEngines => SslEngineSet;

    private static readonly FrozenSet<EngineType> CharsetOverridingEngineSet = [.. SupportedEngines.SupportCharsetOverriding()];

    public static FrozenSet<EngineType> SupportCharsetOverridingEngines => CharsetOverridingEngineSet;

    private static readonly FrozenSet<EngineType> AuthenticationEngineSet =
        SupportedEngines.GetEngineTypes(ns => ns.SupportsAuthentication());

    public static FrozenSet<EngineType> SupportAuthenticationEngines => AuthenticationEngineSet;

    public static bool IsSingleWorkerMetaEngine(this IEngine engine)
    {
        return SingleWorkerMetaEngineSet.Contains(engine.Type);
    }

    public static bool IsSingleWorkerMetaIndexEngine(this IEngine engine)
    {
        return SingleWorkerMetaIndexEngineSet.Contains(engine.Type);
    }

    public static bool IsSingleWorkerLoadEngine(this IEngine engine)
    {
        return SingleWorkerLoadEngineSet.Contains(engine.Type);
    }

    public static bool IsNonTransactionableEngine(this IEngine engine)
    {
        return NonTransactionableEngineSet.Contains(engine.Type);
    }

    /// <summary>
    /// Returns whether the engine's type is in the storage set; it gives a bool, not a set.
    /// </summary>
    public static bool StorageEngines(this IEngine engine)
    {
        return StorageEngineSet.Contains(engine.Type);
    }

    /// <summary>
    /// The index and load sets each add one type on top of this set, so every single-worker meta
    /// engine is also single-worker for indexes and for loading.
    /// </summary>
    private static readonly FrozenSet<EngineType> SingleWorkerMetaEngineSet = [.. UntestableEngineSet, EngineType.CSV, EngineType.Json];
    private static readonly FrozenSet<EngineType> SingleWorkerMetaIndexEngineSet = [..SingleWorkerMetaEngineSet, EngineType.Avro];
    private static readonly FrozenSet<EngineType> SingleWorkerLoadEngineSet = [..SingleWorkerMetaEngineSet, EngineType.Parquet];
    /// <summary>
    /// These four sets have no members, so the checks and the property built on them answer false
    /// or empty for every type.
    /// </summary>
    private static readonly FrozenSet<EngineType> UnicodePrefixedEngineSet = [];
    private static readonly FrozenSet<EngineType> DatabaseListEngineSet = [];
    private static readonly FrozenSet<EngineType> DontCreateFileTablesEngineSet = [];
    private static readonly FrozenSet<EngineType> ReplicationTargetExcludeEngineSet = [];

    public static bool SupportsDatabaseList(this EngineType item)
    {
        return DatabaseListEngineSet.Contains(item);
    }

    public static bool IsUnicodePrefixed(this EngineType item)
    {
        return UnicodePrefixedEngineSet.Contains(item);
    }

    public static bool DontCreateFileTablesEngine(this EngineType item)
    {
        return DontCreateFileTablesEngineSet.Contains(item);
    }

    public static FrozenSet<EngineType> ReplicationTargetExcludeEngines => ReplicationTargetExcludeEngineSet;

    /// <summary>
    /// Each call builds a new engine. The three DB2 types share Db2Engine and are told apart by the
    /// type passed in. VerticaOdbc builds the same VerticaEngine as Vertica, and Yellowbrick builds
    /// a PostgresEngine. The switch has no default arm, so a type that is not listed, such as
    /// SynapseDw or SqlServerXpress, throws SwitchExpressionException.
    /// </summary>
    public static IEngine CreateEngine(this EngineType type)
    {
        return type switch
        {
            EngineType.DB2Luw => new Db2Engine(EngineType.DB2Luw),
            EngineType.DB2iSeries => new Db2Engine(EngineType.DB2iSeries),
            EngineType.DB2zOS => new Db2Engine(EngineType.DB2zOS),
            EngineType.MariaDB => new MariaDbEngine(),
            EngineType.MySQL => new MySqlEngine(),
            EngineType.CockroachDB => new CockroachEngine(),
            EngineType.Greenplum => new GreenplumEngine(),
            EngineType.Postgres => new Databases.Postgres.PostgresEngine(),
            EngineType.RedShift => new RedShiftEngine(),
            EngineType.FabricLakehouse => new FabricLakehouseEngine(),
            EngineType.FabricMirrored => new FabricMirroredEngine(),
            EngineType.FabricWarehouse => new FabricWarehouseEngine(),
            EngineType.FabricSql => new FabricSqlEngine(),
            EngineType.SqlAzure => new SqlAzureEngine(),
            EngineType.AzureSqlHyperscale => new AzureSqlHyperscaleEngine(),
            EngineType.SQLCE => new SqlCeEngine(),
            EngineType.SQLServer => new SqlServerEngine(),
            EngineType.Synapse => new SynapseEngine(),
            EngineType.SynapseServerless => new Databases.SynapseServerless.SynapseServerlessEngine(),
            EngineType.SybaseAsa => new SybaseAsaEngine(),
            EngineType.SybaseAse => new SybaseAseEngine(),
            EngineType.SybaseIq => new SybaseIqEngine(),
            EngineType.Avro => new AvroEngine(),
            EngineType.CSV => new CsvEngine(),
            EngineType.Json => new JsonEngine(),
            EngineType.Parquet => new ParquetEngine(),
            EngineType.Access => new AccessEngine(),
            EngineType.Advantage => new AdvantageEngine(),
            EngineType.Aps => new ApsEngine(),
            EngineType.BigQuery => new BigQueryEngine(),
            EngineType.Databricks => new DatabricksEngine(),
            EngineType.DBF => new DbfEngine(),
            EngineType.DevNull => new DevNullEngine(),
            EngineType.Excel => new ExcelEngine(),
            EngineType.FileMaker => new FileMakerEngine(),
            EngineType.Firebird => new FirebirdEngine(),
            EngineType.GuptaSqlBase => new GuptaSqlBaseEngine(),
            EngineType.Informix => new InformixEngine(),
            EngineType.Ingres => new IngresEngine(),
            EngineType.Interbase => new InterbaseEngine(),
            EngineType.LocalDb => new LocalDbEngine(),
            EngineType.Netezza => new NetezzaEngine(),
            EngineType.NexusDB => new NexusDbEngine(),
            EngineType.NuoDb => new NuoDbEngine(),
            EngineType.ODBC => new OdbcEngine(),
            EngineType.Oracle => new OracleEngine(),
            EngineType.Paradox => new ParadoxEngine(),
            EngineType.Pervasive => new PervasiveEngine(),
            EngineType.Progress => new ProgressEngine(),
            EngineType.QuickBooks => new QuickBooksEngine(),
            EngineType.Siard => new Databases.Siard.SiardEngine(),
            EngineType.Snowflake => new SnowflakeEngine(),
            EngineType.Spanner => new Databases.Spanner.SpannerEngine(),
            EngineType.SparkSql => new SparkSqlEngine(),
            EngineType.SQLite => new SqliteEngine(),
            EngineType.Teradata => new TeradataEngine(),
            EngineType.Vertica => new VerticaEngine(),
            EngineType.VerticaOdbc => new VerticaEngine(),
            EngineType.VirtualSeeding => new VirtualSeedingEngine(),
            EngineType.VistaDB => new VistaDbEngine(),
            EngineType.Yellowbrick => new Databases.Postgres.PostgresEngine()
        };
    }

    public static string GetCode(this EngineType item)
    {
        return BaseEngine.CodeFromType(item);
    }
}
