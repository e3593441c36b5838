/*
 * Defines what every engine-specific database adapter must provide, so shared migration code can
 * work with any engine through one type. Capability flags tell callers which features an engine
 * has. Connection and transaction members manage a live session. Fetch methods load schemas,
 * tables, sequences, indexes, constraints and triggers into collections that the find and add
 * members then work on. Members ending in Ddl or Sql return statement text, while the execute,
 * create and reader members run statements against the server. Value conversion, bulk loading and
 * before/after load SQL support copying rows, and the static NewDatabase picks an adapter factory
 * by engine type.
 */
using System.Collections.Immutable;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;

using Meta.Cdc;
using Meta.ConnInfos;
using Meta.Loader;
using Meta.Model;
using Meta.Partitioning;
using Meta.Writer;

using Util;
using Constraint = Meta.Model.Constraint;

namespace Meta.Interfaces;

/// <summary>
/// Because it extends IAsyncDisposable, callers can hold an adapter in an await using block.
/// </summary>
public interface IDatabase : IConnValidation, IAsyncDisposable
{
  /// <summary>
  /// Callers can read these capability flags to branch per engine; only IsUnicode, SupportsSpatial,
  /// SupportsExtendedStrings and ShouldFixConnection have setters on this interface.
  /// </summary>
  bool IsRelational { get; }
  bool IsHierarchical { get; }
  bool IsUnicode { get; set; }
  bool CanCreateBlankDatabase { get; }
  bool SupportsIndexes { get; }
  bool SupportsForeignKeys { get; }
  bool SupportsOverridingSystemValue { get; }
  bool SupportsSpatial { get; set; }
  bool SupportsExtendedStrings { get; set; }
  ApproximateTableSizesMode ApproximateTableSizesCapability { get; }
  bool SupportsPartitions { get; }
  bool SupportsDistribution { get; }
  bool SupportsMultiColumnDistribution { get; }
  bool CanReadAllMetadataAtOnce { get; }
  bool UsesFileStreaming { get; }
  bool DetectsIncrementsFromTriggers { get; }
  bool SupportsUserDataTypes { get; }
  bool SupportsComputedColumns { get; }
  bool SupportsNullablePrimaryKey { get; }
  bool ShouldImport { get; }
  bool HasIngestion { get; }
  bool SupportsSingleInserts { get; }
  bool ShouldTruncate { get; }
  bool OnlyWarmTables { get; }
  bool SupportsTableCreation { get; }
  bool ShouldFixConnection { get; set; }
  IDbConnection NativeConnection { get; }
  bool Connected { get; }
  void Connect();
  Task<ResultTuple> ConnectAsync();
  /// <summary>
  /// This default interface member applies unless an adapter supplies its own value, so packet size
  /// is effectively uncapped at int.MaxValue.
  /// </summary>
  public int MaxPacketSize => int.MaxValue;
  /// <summary>
  /// TryConnect and TryConnectAsync report the outcome as a ResultTuple, whereas Connect returns
  /// nothing.
  /// </summary>
  ResultTuple TryConnect();
  Task<ResultTuple> TryConnectAsync();

  void Disconnect();
  /// <summary>
  /// Problems during a timed disconnect go to the two-string callback rather than a return value;
  /// isTarget says which side of the migration this adapter is.
  /// </summary>
  Task DisconnectWithTimeout(bool isTarget, Action<string, string> errorAction);
  void FixConnection(Exception? ex = null, string? sql = null);

  bool TransactionExists { get; }
  IDbTransaction? Transaction { get; }
  /// <summary>
  /// A null isolation level leaves the choice to the adapter; TransactionExists and Transaction
  /// show whether a transaction is open.
  /// </summary>
  void TransactionBegin(IsolationLevel? isolationLevel = null);
  void TransactionRollback();
  /// <summary>
  /// Commit and finish report through a Result, while rollback returns nothing.
  /// </summary>
  Result TransactionCommit();
  Result TransactionFinish();

  string Version { get; }
  int MajorVersion { get; }
  int MinorVersion { get; }
  bool VersionAtLeast(string version);

  QualifiedName? Name { get; set; }
  string? Description { get; }

  string? Collation { get; set; }

  #nullable disable

  /// <summary>
  /// Nullable annotations are switched off from here to the end of the file, so unannotated
  /// reference types below make no not-null promise to flow analysis.
  /// </summary>
  int GetIngestionParallelism();
  (int PackagesParallelism, int SlicesParallelism) GetIngestionTableSlices();
  bool IsSameAs(IDatabase other);
  IdentifierComparisonMode NameComparisonMode { get; set; }
  string ApplyCasing(string name, bool preserveCaseByDefault, CasingMode casing);
  QualifiedName ApplyCasing(QualifiedName name, CasingMode casing);
  bool IsCaseSensitiveIdentifier(string name);
  /// <summary>
  /// Both overloads default maxIdentifierLength to -1, and the string overload can also be told
  /// which metadata object type the name belongs to.
  /// </summary>
  QualifiedName Sanitized(QualifiedName name, int maxIdentifierLength = -1);
  string Sanitized(string name, int maxIdentifierLength = -1, MetadataObjectType? metaType = null);

  // Containers
  MetadataContainer Metadata { get; }
  /// <summary>
  /// Each item exposes Definition and DefinitionMapped, whose validity checks are defined on
  /// IDatabaseObject.
  /// </summary>
  IEnumerable<IDatabaseObject> DatabaseObjects { get; }
  bool MetadataFetched { get; set; }
  void UseMetadataFrom(IDatabase database);

  // Schemas
  string DefaultSchema { get; }
  IEnumerable<Model.Schema> Schemas { get; }
  IEnumerable<string> SchemaNames { get; }
  void ClearSchemas();
  /// <summary>
  /// AllowNull lets callers pass null for the schema name, and AddSchemas takes several names at
  /// once.
  /// </summary>
  Model.Schema? AddSchema([AllowNull] string schemaName);
  void AddSchemas(IEnumerable<string> schemaName);
  void FetchSchemas();
  Model.Schema? FindSchema(string schemaName);
  bool SchemaExists(string schemaName);
  string? SchemaSql(string schemaName);
  string? ObjectSchema(QualifiedName name);

  // User Data Types
  IEnumerable<Model.UserDataType> UserDataTypes { get; }
  int UserDataTypeCount { get; }
  Model.UserDataType? UserDataTypeFind(QualifiedName name);
  void ClearUserDataTypes();
  void AddUserDataType(Model.UserDataType userDataType);
  void FetchUserDataTypes();

  /// <summary>
  /// These Ddl builders return text without running it, and nameOverride emits the same model
  /// object under a different name.
  /// </summary>
  string? UserDataTypeDdlDrop(Model.UserDataType item, QualifiedName? nameOverride = null);
  string? UserDataTypeDdlCreate(Model.UserDataType item, QualifiedName? nameOverride = null);

  // Sequences
  IEnumerable<Model.Sequence> Sequences { get; }
  Model.Sequence? SequenceFind(QualifiedName name);
  void SequenceAdd(Model.Sequence item);
  Model.Sequence SequenceAdd(QualifiedName name);
  void SequencesClear();
  Task FetchSequences();
  string? SequenceDdlCreate(Model.Sequence item, QualifiedName? nameOverride = null);
  string? SequenceDdlDrop(QualifiedName name, QualifiedName? nameOverride = null);

  // Tables
  IEnumerable<Model.Table> Tables { get; }
  int TableCount { get; }
  IEnumerable<QualifiedName> TableNames { get; }
  IEnumerable<QualifiedName> TableNamesAliased { get; }
  /// <summary>
  /// TableDrop runs the drop under a timeout and reports the outcome, whereas TableDropDdl only
  /// returns its SQL.
  /// </summary>
  Task<ResultTuple> TableDrop(QualifiedName tableName, int timeout);
  string TableDropDdl(QualifiedName tableName);

  void ClearTables();
  Model.Table NewTable(QualifiedName name);
  Model.Table AddTable(QualifiedName tableName);
  Model.Table GetOrAddTable(QualifiedName tableName);
  void AddTables(IEnumerable<QualifiedName> tableNames);

  Model.Table? FindTable(QualifiedName tableName);
  Model.UserDataType? FindUserDataType(QualifiedName typeName);
  Model.Table? FindTable([AllowNull] string tableName);
  Model.Table? FindTableExisting(QualifiedName tableName, string? parentFallback = null);
  Model.Table? FindTableExistingExact(QualifiedName tableName);
  void FetchTables(bool includeViews);
  void RemoveTable(QualifiedName tableName);
  /// <summary>
  /// Counts rows, optionally with a where clause; timeout defaults to 30 here, as in the other SQL
  /// members.
  /// </summary>
  Task<long> GetTableRecordCountAsync(QualifiedName tableName, string? whereClause = null, int timeout = 30);
  ResultTuple DropTableFile(QualifiedName tableName);
  string? TableCommentSql(QualifiedName tableName, string comment);
  /// <summary>
  /// A success flag comes alongside the sizes, so Sizes should be read only when Success is true.
  /// </summary>
  Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[]? tableNames = null);
  Task<(QualifiedName Table, string Type, string[] Columns)[]> FetchDistributionPolicies(QualifiedName? tableNameFilter = null);

  /// <summary>
  /// These give the two directions of table dependencies: the tables that depend on the given
  /// table, and the tables it depends on.
  /// </summary>
  QualifiedName[] DependedOnByTables(QualifiedName tableName);
  QualifiedName[] DependsOnTables(QualifiedName tableName);

  // Post-Load
  ValueTask<Result> ProcessTableLoadFinished(QualifiedName tableName, IEnumerable<LoaderColumnInfo>? columns = null, long recordCount = 0);

  // Partitions
  Task FetchPartitioning(QualifiedName? tableNameFilter = null);
  string PartitioningDdl(IPartitioningDescriptor descriptor, IReadOnlyCollection<string> targetColumnNames);
  string[] PartitioningWhereExpressions(IPartitioningDescriptor descriptor);

  // Columns
  #pragma warning disable IDE0330 // Use 'System.Threading.Lock'
  // ReSharper disable once InconsistentlySynchronizedField
  ImmutableHashSet<string> ReservedColumnNames { get; }
  #pragma warning restore IDE0330 // Use 'System.Threading.Lock'
  /// <summary>
  /// The FetchSingleTable methods, which take one table, and the FetchAll...AtOnce methods, which
  /// take none, are the two ways this interface loads columns, indexes and constraints.
  /// </summary>
  void FetchSingleTableColumns(Model.Table table, bool includeViews);
  void FetchAllTableColumnsAtOnce();
  string ColumnCommentSql(QualifiedName tableName, string columnName, string comment);
  bool IsColumnTypeSortable(ColumnType columnType);

  // Indexes
  List<TableIndexInfo> IndexInfos { get; }
  void FetchSingleTableIndexes(Model.Table tableFilter);
  void FetchAllIndexesAtOnce();
  TableIndexInfo[] FetchAllIndexes();
  Task<ResultTuple> DisableIndexAsync(QualifiedName tableName, string ixName);
  Task<ResultTuple> EnableIndexAsync(QualifiedName tableName, string ixName);
  /// <summary>
  /// Index SQL can be built from loose parts including a subtype, or from a Model.Index;
  /// AnsiCompatibleIndexSql takes the parts without a subtype.
  /// </summary>
  string IndexSql(QualifiedName tableName, string indexName, IndexColumn[] indexColumns, IndexType type, IndexSubType subType);
  string IndexSql(Model.Index index);
  string AnsiCompatibleIndexSql(QualifiedName tableName, string indexName, IndexColumn[] indexColumns, IndexType type);

  // Checks
  Task<ResultTuple> CheckUniquenessAsync(QualifiedName tableName, TableColumn[] keyColumns);

  Task<Result> IndexCreate(Model.Index index);

  // Constraints
  List<TableFkInfo> FkInfos { get; }
  void FetchSingleTableConstraints(Model.Table tableFilter);
  void FetchAllConstraintsAtOnce();
  TableFkInfo[] FetchAllForeignKeys();
  /// <summary>
  /// The result is an array, so one constraint can yield several statements.
  /// </summary>
  string[] ForeignKeySql(QualifiedName tableName, Constraint constraint);

  Task<Result> ConstraintCreate(Constraint constraint);

  // Triggers
  IEnumerable<Trigger> Triggers { get; }
  int TriggerCount { get; }
  void DisableTableTriggers(QualifiedName tableName);
  void EnableTableTriggers(QualifiedName tableName);
  (QualifiedName Table, string Column)[] DetectIncrementsFromTriggers();

  // Sql
  IDbCommand? CurrentCommand { get; }
  /// <summary>
  /// Every sync and async execution overload defaults the timeout to 30, and the Safe variants
  /// return the outcome as a ResultTuple instead of only a value.
  /// </summary>
  int ExecuteSql(string sqlCommand, int timeout = 30);

  int ExecuteSql(string sqlCommand, CommandParameter[] parameters, int timeout = 30);

  Task<int> ExecuteSqlAsync(string sqlCommand, int timeout = 30);

  Task<int> ExecuteSqlAsync(string sqlCommand, CommandParameter[] parameters, int timeout = 30);

  Task<ResultTuple> ExecuteSqlSafeAsync(string sqlCommand, int timeout = 30);

  object? ExecuteScalar(string sqlCommand, int timeout = 30);
  (ResultTuple, object?) ExecuteScalarSafe(string sqlCommand, int timeout = 30);
  Task<object?> ExecuteScalarAsync(string sqlCommand, int timeout = 30);
  Task<(ResultTuple, object?)> ExecuteScalarSafeAsync(string sqlCommand, int timeout = 30);

  CommandParameter[] GetSanitizedParameterVar(object?[] values, ColumnType[] types, bool[] notNulls);
  DbParameter GetParameter(CommandParameter parameter);
  string ParameterPlaceholder(int index);
  string ParameterName(int index);
  bool UseParameterizedDml(ColumnType type);
  bool SqlValueTruncates(SimpleDataType dataType, object value);
  int DmlBatchStatements { get; }
  int DmlBatchMaxParameters { get; }
  /// <summary>
  /// The synchronous readers take params ReadOnlySpan, while the async ones take a nullable array,
  /// because an async method cannot declare a ReadOnlySpan parameter.
  /// </summary>
  IDataReader GetReader(string sql, int timeout = 30, params ReadOnlySpan<CommandParameter> parameters);
  Result<IDataReader> GetReaderSafe(string sql, int timeout = 30, params ReadOnlySpan<CommandParameter> parameters);

  Task<IDataReader> GetReaderAsync(string sql, int timeout = 30, CommandParameter[]? parameters = null, CancellationToken cancellation = default);
  Task<Result<IDataReader>> GetReaderSafeAsync(string sql, int timeout = 30, CommandParameter[]? parameters = null, CancellationToken cancellation = default);

  /// <summary>
  /// IDatabaseList.GetDatabaseList calls this to run its listing SQL and read names from the
  /// reader.
  /// </summary>
  public Task<Result<IDataReader>> ExecuteScriptReaderSafe(string sqlCommand, int timeout = 30, CancellationToken cancellation = default);

  /// <summary>
  /// Column names and column expressions are passed separately here; GetTableReaderSql builds only
  /// the query text, from the expressions and the optional where clause.
  /// </summary>
  IDataReader GetTableReader(
    QualifiedName tableName, IEnumerable<string> selectedColumnNames,
    IEnumerable<string> selectedColumnExpressions, string? whereClause = null, int timeout = 30);

  Task<IDataReader> GetTableReaderAsync(
    QualifiedName tableName, IEnumerable<string> selectedColumnNames,
    IEnumerable<string> selectedColumnExpressions, string? whereClause = null, int timeout = 30, CancellationToken cancellation = default);

  string GetTableReaderSql(
    QualifiedName tableName, IEnumerable<string> selectedColumnExpressions, string? whereClause = null);

  Task<IDataReader> GetProcedureReader(QualifiedName procName, Parameter[] parameters, int timeout = 30);
  Task<IDataReader> GetFunctionReader(string commandText, CommandParameter[] parameters, bool returnsRefCursor = false);

  Task<IDataReader> GetCursorReader(object cursorValue, int timeout = 30);

  IBulkLoader NewBulkLoader(BulkLoaderSettings settings);
  IDirectDataWriter GetDirectTableWriter(ConnInfo info, QualifiedName tableName, LoaderColumnInfo[] columns, DirectTableWriterInfo writerInfo, string tableCommentSql);
  IDirectDataWriter GetDirectTableWriter(ConnInfo info, System.IO.Stream writeStream, System.Text.Encoding encoding, LoaderColumnInfo[] columns, EngineType? targetEngine = null);
  Task<ResultTuple> CreateDatabaseAsync(ConnInfo info, Action<(string started, string succeeded)>? callback = null);

  // Utility
  string Expanded(string value);
  /// <summary>
  /// NotNullIfNotNull tells nullable-aware callers that a non-null QualifiedName always yields a
  /// non-null string.
  /// </summary>
  [return: NotNullIfNotNull(nameof(value))]
  string? Expanded(QualifiedName? value);
  string Expanded(IEnumerable<string> names);

  ICdcTarget GetCdcTarget(CdcTargetTableInfo[] tableInfos);
  Task<Result> ConversionStart(Model.Table[] tables);
  Task<Result> ConversionFinish(IDatabase[] sourceDbs, string optionsString, CancellationToken cancellation);

  System.Action<string, string> GetValueReportWarning { get; set; }

  /// <summary>
  /// GetValueSource reads a field by index from a reader; GetValueTargetPrepare accepts a possibly
  /// null value, while GetValueTarget takes a value plus the target's not-null flag and optional
  /// precision.
  /// </summary>
  [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
  object? GetValueSource(IDataReader reader, int fieldIndex, ColumnType columnType, int? precision = null);

  [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
  object? GetValueTargetPrepare(object? data, ColumnType columnType);

  [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
  object? GetValueTarget(object data, ColumnType columnType, bool notNull, int? precision = null);

  // Properties
  public IEngine Engine { get; }
  // The connection settings, which Database holds and IDatabaseList and the importers read.
  ConnInfo Info { get; set; }
  public EngineType? EngineTypeIntermediate { get; set; }
  Server? ParentServer { get; }

  public bool DryRun { get; set; }
  DbLogger Logger { get; }
  public bool ShouldReportSqlError { get; set; }

  // DML Utility
  LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes);
  string SqlExpressionColumnStringContent(string columnName, ColumnDataType columnDataType, bool targetNotNull = false, bool collate = false);
  /// <summary>
  /// Each load-time SQL hook receives the table and its columns, and LoadSessionSqlIsBatchScoped
  /// tells callers how that SQL is scoped.
  /// </summary>
  string? SqlToRunBeforeLoad(QualifiedName tableName, IEnumerable<TableColumn> columns);
  string? SqlToRunAfterLoad(QualifiedName tableName, IEnumerable<TableColumn> columns);
  bool LoadSessionSqlIsBatchScoped { get; }
  string? SqlValue(TableColumn column, object? value);
  string SqlValue(SimpleDataType dataType, bool notNull, object? value);
  DbCommand GetCommand(string sql, int timeout = 30);
  /// <summary>
  /// Looks up a factory by the connection info's Type; if no factory is registered for that engine
  /// type, the dictionary indexer throws KeyNotFoundException.
  /// </summary>
  public static IDatabase NewDatabase(ConnInfo connInfo) => creators[connInfo.Type](connInfo);
  /// <summary>
  /// This factory registry keyed by engine type starts empty and is private, so only members of
  /// this interface can reach it.
  /// </summary>
  internal static readonly Dictionary<EngineType, Func<ConnInfo, IDatabase>> creators = [];

  Task WriteReport(string folderPath, bool isTarget);
}
