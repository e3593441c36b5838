/*
 * The enums that the files of this part use and no file declared. Each holds the
 * members its callers name; the order and numbering carry no meaning unless a comment says so.
 */
namespace Meta
{
    /// <summary>How rows are written into a target table; returned by IDatabase.OptimalLoadMode.</summary>
    public enum LoadMode
    {
        Bulk, Direct, SingleRowValues, SingleRowVarBinding, MultiRowValues, MultiRowSelect, MultiInsertBlock,
        BulkCopy, BulkInsert, BULK_INSERT, Copy, COPY, DifferentialCopy, DifferentialQuery, DirectHierarchical, Hierarchical,
        IGNORE, Insert, InsertCopy, InsertMultizoneCopy, Merge, Native, Poke, Query, RowByRow, Script, Sequential,
        TEMP_TABLE, TableTruncateInsert, TruncInsertCopy, UNLOGGED
    }

    /// <summary>Kind of file storage; the key of Creator's storage factories. Unset, the default, lets a file engine take local storage.</summary>
    public enum StorageType
    {
        Unset, None, LocalStorage, AzureDataLakeStorage, AzureDataLakeStorageGen2, AzureBlobStorage, AzureBlob, AzureStorage,
        AmazonS3, GoogleCloudStorage, GoogleStorage, FabricLakehouse, AzureKeyVaultService
    }

    public enum SqlServerAuthenticationType
    {
        Default, SqlServer, Sql = SqlServer, Windows, AadPassword, AadServicePrincipal, AadMfa, AadManagedIdentity, AadIntegrated, AadInteractive
    }

    public enum SqlServerNetworkLibraryType { Default, TCPIP, NamedPipes, SharedMemory }

    public enum MetadataObjectType
    {
        Table, View, Column, Function, Procedure, StoredProcedure, Trigger, Sequence, Synonym, Type, UserDefinedType,
        CreateType, Package, PackageBody, Directory
    }

    public enum AzureAuthenticationType { AadPassword, AadServicePrincipal, AadMfa, AadManagedIdentity, Sas, Anonymous }

    /// <summary>The stage of metadata loading that a status or error report belongs to.</summary>
    public enum MetadataFetchStage
    {
        Connecting, DatabaseInfo, Schema, Table, View, Column, Index, Constraint, Trigger, Sequence, Generator, Synonym,
        Procedure, Function, Parameter, UserDataType, Domain, Rule, Role, Assembly, Tablespace, Ddl, Exception, Disconnecting
    }

    public enum OdbcConnectionMode { ConnectionString, Dsn }

    public enum OracleConnectionType { Direct, Basic, Client, OracleClient, TNS }

    public enum SshAuthenticationMethod { UsernamePassword, Password, KeyFile }
}

namespace Meta.Model
{
    /// <summary>Engine-neutral index kind.</summary>
    public enum IndexType
    {
        Unknown, Index, Standard, Unique, NonUnique, Primary, PrimaryClustered, PrimaryKeyClustered, PrimaryKeyNonClustered, NonClustered
    }

    /// <summary>Physical variant of an index.</summary>
    public enum IndexSubType
    {
        None, Invalid, Clustered, NonClustered, NonClusteredUnique, ClusteredColumnStore, NonClusteredColumnStore, CoveredColumnStore,
        NonClusteredHash, Hash, Xml, Spatial, Rtree, BTree, Btree = BTree, Ascending, Descending, FullText, ColumnStore, Filtered
    }

    public enum ConstraintType
    {
        Unknown, PrimaryKey, ForeignKey, Unique, UniqueKey, Check, Default, Nullability, OracleScope, OracleWithRowid
    }

    public enum ForeignKeyAction { NoAction, Cascade, SetNull, SetDefault, Restrict }

    /// <summary>How a data type writes its size: bare, with precision, or with precision and scale; Unknown where the engine has no such type.</summary>
    public enum DataTypeSizeFormat { Unknown, Standalone, Precision, PrecisionScale, Optional }

    public enum FunctionType { Scalar, TableValued, InlineTable, AssemblyScalar, AssemblyTableValued }

    public enum TriggerActivates { Insert, Update, Delete }

    public enum TriggerTime { BeforeEachRow, AfterEachRow, BeforeStatement, AfterStatement, BeforeEvent, AfterEvent, InsteadOf }
}

namespace Meta.FileStorage
{
    public enum StorageFormatType { None, CSV, Csv = CSV, Parquet, Avro }

    public enum StorageCompressionType { None, Gzip, Snappy, Brotli }

    public enum StorageDataHandling
    {
        None, Overwrite, Timestamped, FolderPerTable, FolderPerTableClear, FolderPerTableByTimestamp, ClearBeforeRun, ClearStorage,
        UseExistingData, CopyFromSourceDatabase, Export, Download, LoadServer
    }

    public enum StorageTemperature { Hot, Warm, Cool, Cold, Warehouse }

    public enum FileDataInferring { Optimized, AllRows, AllColumnsAreText }
}

namespace Meta.Partitioning
{
    public enum PartitioningType { None, Date, Hash, ExplicitNumeric, ExplicitDecimal, ExplicitString, SlicedNumeric }

    public enum PartitioningTimePeriod { Year, Month, Day, Hour, Minute }
}

namespace Meta.Cdc
{
    public enum CdcChangeType { Insert, Update, Delete, Truncate }
}
