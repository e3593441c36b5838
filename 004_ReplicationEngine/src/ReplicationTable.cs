/*
 * Holds the per-table state of a migration or replication project and turns a source table into an
 * ordered list of ColumnDefinition mappings against a target database. ReplicateTable finds the
 * source table and takes one of two paths. The conversion path builds new target columns or binds
 * to an existing table. The replication path only binds to target columns that already exist.
 * Manually mapped tables keep their stored mappings on both paths. ProjectOptions, which
 * BuildTableDdl reads, is assigned by ReplicateTable or ConfigureForOperation, so one of them has
 * to run first. Parsed XML or a TableReplicationPlan fills the same fields from stored
 * configuration.
 */
using Meta;
using Meta.Engines;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using MetaAdapter;
using ReplicationEngine;
using ReplicationEngine.Options;
using System.Collections.Concurrent;
using System.Collections.Frozen;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices.Marshalling;
using System.Text;
using System.Text.Json.Serialization;
using System.Xml;
using Util;
using Util.Extensions;

// ReSharper disable RedundantCaseLabel

/// <summary>
/// Replication Table
/// </summary>
public sealed partial class ReplicationTable {

  #region options

  /// <summary>
  /// Per-table statistics and settings. BuildTableDdl and ApplyDistribution read and write its
  /// distribution policy, hash columns, description and byte size, and ResolveKeys stores the
  /// natural comparison key in its Keys.
  /// </summary>
  private TableStatistics tableSettings = new();

  /// <summary>
  /// Qualified with global:: because the nested private struct TableCreationState further down has
  /// the same simple name and would otherwise be picked inside this class.
  /// </summary>
  private readonly global::TableCreationState progressCounters = new();

  /// <summary>
  /// ConfigureForOperation always replaces the backup with a fresh instance. It keeps these
  /// statistics for compared-diff replication and recovery runs and replaces them otherwise.
  /// </summary>
  private RecordStatistics comparisonStats = new();

  private RecordStatistics comparisonStatsBackup = new();

  private bool isSelected;

  private bool isManuallyMapped;

  private TableCreation tableCreation;

  private bool preserveData;

  /// <summary>
  /// Defaults to Everything, and ParseTableFromXml keeps this default when its attribute is absent.
  /// Outside replication, ConfigureForOperation turns index and foreign-key creation off for
  /// every mode but Everything and None.
  /// </summary>
  private DataCopying dataCopying = DataCopying.Everything;

  /// <summary>
  /// Both creation flags start true and stay so unless XML, a plan or ConfigureForOperation
  /// overrides them.
  /// </summary>
  private bool createIndexes = true;

  private bool createForeignKeys = true;

  private Meta.LoadMode loadMode;

  private TableIndexing tableIndexing;

  private bool useComputeExpressions;

  private bool useUserDataTypes;

  private DataValidation dataValidation;

  public TableStatistics GetTableSettings() => tableSettings;

  public void SetTableSettings(TableStatistics value) => tableSettings = value;

  public global::TableCreationState GetProgressCounters() => progressCounters;

  public RecordStatistics GetComparisonStats() => comparisonStats;

  public void SetComparisonStats(RecordStatistics value) => comparisonStats = value;

  public RecordStatistics GetComparisonStatsBackup() => comparisonStatsBackup;

  public void SetComparisonStatsBackup(RecordStatistics value) => comparisonStatsBackup = value;

  public bool IsSelected() => isSelected;

  public void SetIsSelected(bool value) => isSelected = value;

  public bool IsManuallyMapped() => isManuallyMapped;

  public void SetIsManuallyMapped(bool value) => isManuallyMapped = value;

  public TableCreation GetTableCreation() => tableCreation;

  public void SetTableCreation(TableCreation value) => tableCreation = value;

  public bool GetPreserveData() => preserveData;

  public void SetPreserveData(bool value) => preserveData = value;

  public DataCopying GetDataCopying() => dataCopying;

  public void SetDataCopying(DataCopying value) => dataCopying = value;

  public bool GetCreateIndexes() => createIndexes;

  public void SetCreateIndexes(bool value) => createIndexes = value;

  public bool GetCreateForeignKeys() => createForeignKeys;

  public void SetCreateForeignKeys(bool value) => createForeignKeys = value;

  public Meta.LoadMode GetLoadMode() => loadMode;

  public void SetLoadMode(Meta.LoadMode value) => loadMode = value;

  public TableIndexing GetTableIndexing() => tableIndexing;

  public void SetTableIndexing(TableIndexing value) => tableIndexing = value;

  /// <summary>
  /// True when the target table is expected to exist already
  /// </summary>
  public bool ShouldSkipTableCreation(ReplicationProjectType projectType, ReplicationSettings settings) {
    // Content conversion always reports true. For other project types the final return is reached
    // only when the table is not manually mapped and the settings expect an existing table or copy
    // deltas.
    if (projectType != ReplicationProjectType.CsvToDb) {
      // This branch applies when the table is manually mapped, or when the settings neither expect
      // an existing table nor copy deltas. It then yields true only for a manually mapped table
      // whose own mode is ExpectExisting or whose project copies deltas. Example: a table that is
      // not manually mapped, with settings Recreate and Everything, gives false.
      if (IsManuallyMapped() || settings.GetTableCreation() != TableCreation.ExpectExisting && settings.GetDataCopying() != DataCopying.Delta)
        return IsManuallyMapped() && (GetTableCreation() == TableCreation.ExpectExisting || settings.GetDataCopying() == DataCopying.Delta);
    }

    return true;
  }

  public bool GetUseComputeExpressions() => useComputeExpressions;

  public void SetUseComputeExpressions(bool value) => useComputeExpressions = value;

  public bool GetUseUserDataTypes() => useUserDataTypes;

  public void SetUseUserDataTypes(bool value) => useUserDataTypes = value;

  public DataValidation GetDataValidation() => dataValidation;

  public void SetDataValidation(DataValidation value) => dataValidation = value;

  #endregion

  #region sources

  private readonly List<string> keyColumns = [];

  private string customTableOptions;

  /// <summary>
  /// When this holds text, BuildTableDdl returns it verbatim and skips every generated
  /// distribution, indexing and partitioning clause.
  /// </summary>
  public string CustomTableOptions {
    get => customTableOptions;
    set => customTableOptions = value;
  }

  private string generatedDdl;

  /// <summary>
  /// Holds the last DDL fragment built for the table. RefreshPartitioning treats a blank value as
  /// no partitioning, and both BuildTableDdl and ProcessConversion overwrite it.
  /// </summary>
  [JsonIgnore]
  public string GeneratedDdl {
    get => generatedDdl;
    set => generatedDdl = value;
  }

  #endregion

  private string cutOffColumnName;

  public string CutOffColumnName {
    get => cutOffColumnName;
    set => cutOffColumnName = value;
  }

  private string cutOffWarmValue;

  public string CutOffWarmValue {
    get => cutOffWarmValue;
    set => cutOffWarmValue = value;
  }

  private string cutOffHotValue;

  public string CutOffHotValue {
    get => cutOffHotValue;
    set => cutOffHotValue = value;
  }

  private Meta.FileStorage.StorageTemperature storageTemperature = Meta.FileStorage.StorageTemperature.Cold;

  public Meta.FileStorage.StorageTemperature GetStorageTemperature() => storageTemperature;

  public void SetStorageTemperature(Meta.FileStorage.StorageTemperature value) => storageTemperature = value;

  private string effectiveSourceWhere;

  public string EffectiveSourceWhere {
    get => effectiveSourceWhere;
    set => effectiveSourceWhere = value;
  }

  /// <summary>
  /// Both checks need the cut-off column name plus the matching value to have content. A null value
  /// counts as absent, so a column name alone yields false.
  /// </summary>
  public bool HasCutOffColumns() => (CutOffColumnName?.HasContent() ?? false) && (CutOffHotValue?.HasContent() ?? false);

  public bool HasCutOffWarmColumns() => (CutOffColumnName?.HasContent() ?? false) && (CutOffWarmValue?.HasContent() ?? false);

  #region partitioning

  /// <summary>
  /// RefreshPartitioning restores this flag only when it recomputes partitioning from non-blank
  /// DDL. Its early return for blank DDL leaves the flag false.
  /// </summary>
  private bool partitioningSourceOnly;

  private Meta.Partitioning.IPartitioningDescriptor partitioningDescriptor;

  private string[] partitionWhereExpressions = [];

  public bool IsPartitioningSourceOnly() => partitioningSourceOnly;

  public void SetPartitioningSourceOnly(bool value) => partitioningSourceOnly = value;

  public Meta.Partitioning.IPartitioningDescriptor PartitioningDescriptor {
    get => partitioningDescriptor;
    set => partitioningDescriptor = value;
  }

  public string[] GetPartitionWhereExpressions() => partitionWhereExpressions;

  public void SetPartitionWhereExpressions(string[] value) => partitionWhereExpressions = value;

  /// <summary>
  /// Never below one: null or empty expressions give 1, and three expressions give 3.
  /// </summary>
  public int GetPartitionCount() => Math.Max(1, GetPartitionWhereExpressions()?.Length ?? 1);

  public void RefreshPartitioning(IDatabase database) {
    // Databases with an intermediate engine type leave all partitioning state untouched.
    if (database.EngineTypeIntermediate.HasValue)
      return;

    // Saves the source-only flag and clears all derived partitioning before rebuilding. A blank or
    // failed analysis therefore leaves no stale descriptor or expressions.
    bool sourceOnly = IsPartitioningSourceOnly();
    SetPartitioningSourceOnly(false);
    PartitioningDescriptor = null;
    SetPartitionWhereExpressions([]);

    if (GeneratedDdl.IsNullOrWhiteSpace())
      return;

    // Parses the text from BuildTableOptionsDdl with the engine's partition analyzer. The
    // resulting descriptor, possibly null, is then turned into where expressions by the database.
    string ddl = BuildTableOptionsDdl(database, null);
    PartitioningDescriptor = AnalyzePartitions(database.Engine.Type, ddl);
    SetPartitionWhereExpressions(database.PartitioningWhereExpressions(PartitioningDescriptor));
    SetPartitioningSourceOnly(sourceOnly);
  }

  private static Meta.Partitioning.IPartitioningDescriptor AnalyzePartitions(EngineType engineType, string ddl) {
    try {
      // Only DB2, Teradata and Synapse have a partition analyzer. Any parser exception is logged
      // and becomes null, so callers see unknown partitioning instead of a failure.
      return engineType switch {
        EngineType.DB2Luw => Parser.Db2.Analyzer.Partitions.AnalyzePartitions(ddl),
        EngineType.Teradata => Parser.Teradata.Analyzer.Partitions.AnalyzePartitions(ddl),
        EngineType.Synapse => Parser.TSQL.Synapse.Analyzer.Partitions.AnalyzePartitions(ddl),
        _ => null
      };
    }
    catch (Exception ex) {
      Util.Helper.DebugLog(ex, null, ResourceStrings.GetString(-1948779989));
      return null;
    }
  }

  #endregion

  private void ApplyDistribution(IDatabase database, Table sourceTable) {
    #region distribution

    // Runs only for Netezza, Teradata and the SQL Server and DB2 engine families; for other
    // engines the table settings keep their distribution values. ProcessConversion passes the
    // source database here, so this records the source table's distribution.
    EngineType engineType = database.Engine.Type;
    if (engineType is EngineType.Netezza or EngineType.Teradata || engineType.IsSqlServerEngine() || engineType.IsDb2Engine()) {
      TableStatistics settings = GetTableSettings();

      // Prefer table properties over the table settings
      string policy = sourceTable.DistributionPolicy ?? settings.DistributionPolicy;
      // Column names come from the source table when it lists any with content. Blank names are
      // dropped, and only an empty result falls back to the configured hash columns.
      string[] columns = (sourceTable.HashDistributionColumns ?? null)?.Where(static column => column.HasContent()).ToArray() ?? [];
      if (columns.Length == 0)
        columns = (settings.HashDistributionColumns ?? null)?.Where(static column => column.HasContent()).ToArray() ?? [];

      // clearDefaults is false here, so recording the source distribution never changes column
      // defaults.
      string description = BuildDistributionClause(database, policy, columns, false);

      GetTableSettings().DistributionPolicy = policy;
      GetTableSettings().HashDistributionColumns = columns;
      GetTableSettings().DistributionDescription = description;
    }

    #endregion
  }

  private string BuildDistributionClause(IDatabase database, string? policy, string[]? columns, bool clearDefaults) {
    // A null or empty policy yields null, which BuildTableDdl leaves out of its result. Otherwise
    // the policy is upper-cased before it is compared and embedded.
    if (policy.HasContent()) {
      policy = policy.ToUpper();

      string? hashClause = null;
      // The hash clause is built only when the policy matches this fixed resource value and at
      // least one column is given. Other policies produce just the prefix and the policy.
      if (policy.EqualsSimple(ResourceStrings.GetString(-1948785652)) && columns is { Length: > 0 }) {

        // Synapse now supports multi hash
        if (!database.SupportsMultiColumnDistribution && columns.Length > 1) {
          // On engines without multi-column distribution only the first column is kept and a note
          // is recorded. An existing distribution note gets this note appended after a separator
          // rather than replaced. Example: columns [a, b] become [a].
          string note = $"{ResourceStrings.GetString(-1948785657)}{columns[0]}{ResourceStrings.GetString(-1948805368)}";
          if (!infoNotes.TryAdd(InfoType.Distribution, note)) {
            infoNotes[InfoType.Distribution] += $"{ResourceStrings.GetString(-1948806353)}{note}";
          }
          columns = [columns[0]];
        }

        // Column names pass through database.Expanded and are joined between fixed resource
        // delimiters.
        hashClause = $"{ResourceStrings.GetString(-1948806291)}{columns.Select<string, string>(database.Expanded).Join(ResourceStrings.GetString(-1948807396))}{ResourceStrings.GetString(-1948807411)}";

        // The columns here are target names, so FindColumnByTargetName reaches their mappings.
        // Their default values are dropped when clearDefaults is set, as it is for clauses
        // BuildTableDdl generates.
        if (clearDefaults) {

          foreach (string name in columns) {
            ColumnDefinition? column = FindColumnByTargetName(name);
            if (column != null)
              column.DefaultValue = null;
          }
        }
      }

      return $"{ResourceStrings.GetString(-1948785629)}{policy}{hashClause}";
    }

    return null;
  }

  public SynapseTableIndexingType ResolveIndexingType(IDatabase database) {

    // A throwaway column created for the engine serves only to parse type names. Any selected
    // column with a large-object type forces Heap; otherwise, including when nothing is selected,
    // ColumnStore is returned.
    TableColumn parser = Creator.NewColumn(database.Engine, ResourceStrings.GetString(-1948799972));
    if (!GetColumnMappings().Where(static column => column.IsNullable()).Select(column => parser.ParseTypeName(column.GetTypeName())).Any(static type => type.IsLargeObject()))
      return SynapseTableIndexingType.ColumnStore;

    return SynapseTableIndexingType.Heap;
  }

  /// <summary>
  /// The table-storage clause of the Synapse family (heap, clustered columnstore, or a clustered
  /// index on the key columns); other engines take none.
  /// </summary>
  private string BuildIndexingClause(IDatabase database, SynapseTableIndexingType indexingType) {
    if (database.Engine.Type is not (EngineType.Synapse or EngineType.SynapseDw or EngineType.Aps))
      return null;
    return indexingType switch {
      SynapseTableIndexingType.Heap => "HEAP",
      SynapseTableIndexingType.ColumnStore => "CLUSTERED COLUMNSTORE INDEX",
      SynapseTableIndexingType.Index when keyColumns.Count > 0 => $"CLUSTERED INDEX ({keyColumns.Select(database.Expanded).Join(", ")})",
      _ => null
    };
  }

  /// <summary>
  /// The CREATE TABLE statement that the partition analyzers read: the selected target columns
  /// (or the given column list) followed by the generated table options.
  /// </summary>
  private string BuildTableOptionsDdl(IDatabase database, string columnsDdl) {
    columnsDdl ??= GetSelectedColumns().Where(static column => column.TargetColumn2 != null)
      .Select(column => column.TargetColumn2.Ddl(database)).Join("," + Environment.NewLine);
    return $"CREATE TABLE {database.Expanded(GetTargetName())} ({Environment.NewLine}{columnsDdl} ){Environment.NewLine}{GeneratedDdl}";
  }

  /// <summary>
  /// Create the distribution, indexing and partitioning clauses for a given table.
  /// </summary>
  /// <param name="database">Engine intance for the given destination platform</param>
  /// <param name="sourceTable">Source table</param>
  public string BuildTableDdl(IDatabase database, Table sourceTable) {
    // keyColumns is reset on every call, including the early return for custom options.
    keyColumns.Clear();
    string distribution = CustomTableOptions;
    // Custom options take precedence over everything else. They become GeneratedDdl, partitioning
    // is refreshed from them, and the text is returned unchanged, with a fixed note replacing any
    // earlier distribution note.
    if (distribution.HasContent()) {
      infoNotes[InfoType.Distribution] = ResourceStrings.GetString(-1948785207);
      GeneratedDdl = distribution;
      RefreshPartitioning(database);
      return distribution;
    }

    #region vars

    TableStatistics settings = GetTableSettings();

    // Indexing is resolved before the distribution check because engines without distribution
    // support still get the indexing clause.
    SynapseTableIndexingType indexingType = ResolveIndexingType(database);

    // ProjectOptions is read here, so ReplicateTable or ConfigureForOperation must already have
    // assigned it.
    DistributionPolicy policy = ProjectOptions.GetDistributionPolicy();

    #endregion

    // Don't bother if no distribution support
    if (!database.SupportsDistribution)
      return BuildIndexingClause(database, indexingType);

    // In the TableStats app an existing distribution description is reused as it is, behind the
    // same resource prefix BuildDistributionClause writes, without consulting column mappings.
    if (Util.Helper.AppName == AppName.TableStats && settings.DistributionDescription.HasContent()) {
      infoNotes[InfoType.Distribution] = ResourceStrings.GetString(-1948785252);
      distribution = $"{ResourceStrings.GetString(-1948785629)}{settings.DistributionDescription}";
    }
    else {
      // Use predefined config
      if (policy == DistributionPolicy.Default && settings.DistributionDescription.HasContent()) {
        infoNotes[InfoType.Distribution] = ResourceStrings.GetString(-1948785248);
        string[] configured = settings.HashDistributionColumns.Select(FindColumnMapping).Where(static column => column is not null).Select(static column => column.GetDataType()).ToArray();
        distribution = BuildDistributionClause(database, settings.DistributionPolicy, configured, true);
      }
      else {
        // prepare distribution columns
        string[] keyNames = [];
        // Distribution keys come from the configured hash columns when there are any. Otherwise
        // they come from the first primary or unique key of the source table that yields at least
        // one mapped column. A WhereOrTrue step, switched by whether the target is Synapse,
        // applies a filter against date-time and incrementing columns.
        if (settings.HashDistributionColumns?.Any() == true)
          keyNames = settings.HashDistributionColumns;
        else
          foreach (string[] key in sourceTable.GetColumnsNamesInPkOrUniqueKeys()) {
            string[] found = key.Select(FindColumnMapping).Where(static column => column is not null)
              .WhereOrTrue(static column => column.TargetColumn2?.DataType is { } dataType && !dataType.ColumnType.IsDateTime() && !column.GetIncrementing(),
                database.Engine.Type != EngineType.Synapse)
              .Select(static column => column.GetColumnName()).ToArray();
            if (found.Length > 0) {
              keyNames = found;
              break;
            }
          }

        // Key names are turned into target names, dropping names without a mapping or with an
        // empty target name. The same Synapse-dependent filter runs again, so keys taken from the
        // settings are checked as well.
        string[] targetNames = keyNames.Select(FindColumnMapping).Where(static column => column is not null && column.GetDataType().HasContent())
          .WhereOrTrue(static column => !column.TargetColumn2.DataType.ColumnType.IsDateTime() && !column.GetIncrementing(), database.Engine.Type != EngineType.Synapse)
          .ToArray()
          .Select(static column => column.GetDataType()).ToArray();

        bool hasKeys = targetNames.Length > 0;
        // The distribution note is reset here, to empty when keys exist or to a fixed message when
        // none do, before more text is appended.
        infoNotes[InfoType.Distribution] = hasKeys ? string.Empty : ResourceStrings.GetString(-1948785373);
        // With Automatic, or Hash without usable keys, the policy is chosen here: Replicate when
        // the byte size is known and below 2 GB, else Hash with keys or Round_Robin without.
        // Example: 1.5 GB with keys gives Replicate, 5 GB with keys gives Hash, and an unknown
        // size without keys gives Round_Robin.
        if (policy == DistributionPolicy.Default || policy == DistributionPolicy.Hash && !hasKeys) {
          DistributionPolicy preferred = hasKeys ? DistributionPolicy.Hash : DistributionPolicy.RoundRobin;
          bool hasSize = settings.Bytes.HasValue;
          // BytesGB is compared even when Bytes is unknown, but hasSize decides whether the
          // comparison is used.
          bool isSmall = settings.BytesGB < 2;
          policy = hasSize && isSmall ? DistributionPolicy.Replicate : preferred;
          if (hasKeys)
            infoNotes[InfoType.Distribution] += ResourceStrings.GetString(-1948779885);
          infoNotes[InfoType.Distribution] += $"{ResourceStrings.GetString(-1948779846)}{targetNames.Join(ResourceStrings.GetString(-1948807396))}";
          if (!hasKeys)
            infoNotes[InfoType.Distribution] += ResourceStrings.GetString(-1948779938);
          (string size, string unit) = Util.Helper.ByteUnitSize((double)settings.Bytes.GetValueOrDefault(), 1);
          infoNotes[InfoType.Distribution] += !hasSize ? ResourceStrings.GetString(-1948779953) : $"{ResourceStrings.GetString(-1948779918)}{size}{ResourceStrings.GetString(-1948806353)}{unit}{ResourceStrings.GetString(-1948806353)}{(isSmall ? ResourceStrings.GetString(-1948803529) : ResourceStrings.GetString(-1948803537))}{ResourceStrings.GetString(-1948780002)}";
        }
        else {
          // An explicitly chosen policy with keys is kept as it is. The note gets a separator only
          // when it already holds text.
          infoNotes[InfoType.Distribution] += $"{(infoNotes[InfoType.Distribution].HasContent() ? ResourceStrings.GetString(-1948807396) : null)}{ResourceStrings.GetString(-1948780014)}";
        }

        // The enum is turned back into its member text for the clause. clearDefaults is true, so
        // the distribution columns lose their default values.
        distribution = BuildDistributionClause(database, policy.ToEnumMember(), targetNames, true);
      }
    }

    // add partitioning only if configured
    string indexing = BuildIndexingClause(database, indexingType);
    string partitioning = null;

    // Partitioning DDL is produced only when the project enables it and the source table has a
    // partitioning descriptor. Its column names are mapped to target names, and unmapped ones are
    // dropped.
    if (ProjectOptions.GetPartitionsEnabled()) {
      if (sourceTable.Partitioning?.Descriptor is not null) {
        string[] partitionColumns = sourceTable.Partitioning.Descriptor.ColumnNames.Select(name => FindColumnMapping(name)?.GetDataType()).Where(static name => name is not null).ToArray();
        partitioning = database.PartitioningDdl(sourceTable.Partitioning?.Descriptor, partitionColumns);
        // Storing the partitioning DDL must come before RefreshPartitioning below, which returns
        // early when GeneratedDdl is blank.
        GeneratedDdl = partitioning;
      }
    }

    RefreshPartitioning(database);

    // Results
    List<string> parts = [];
    // Distribution is included whenever it is non-null, while indexing and partitioning need
    // content. Parts are joined with a newline and a fixed resource separator, so an empty list
    // yields an empty string.
    if (distribution != null)
      parts.Add(distribution);
    if (indexing.HasContent())
      parts.Add(indexing);
    if (partitioning.HasContent())
      parts.Add(partitioning);
    return parts.Join(Environment.NewLine + ResourceStrings.GetString(-1948779982));
  }

  #region columns

  /// <summary>
  /// Ordered mapping list. Conversion rebuilds it in source-column order followed by user-defined
  /// columns, and most queries below filter it by the selection flag read through IsNullable.
  /// </summary>
  private readonly List<ColumnDefinition> columnMappings = [];

  private ColumnDefinition[] columnMappingsArray;

  public IReadOnlyList<ColumnDefinition> GetColumnMappings() => columnMappings;

  public void AddColumnMapping(ColumnDefinition column) => columnMappings.Add(column);

  /// <summary>
  /// New user-defined columns start selected, with the given name also used as target name. Later
  /// processing gives them a target column through InitializeUserDefinedColumn.
  /// </summary>
  public ColumnDefinition AddNewColumn(string name) {
    ColumnDefinition newColumn = new(name);
    newColumn.SetColumnKind(CustomizedColumnType.UserDefined);
    newColumn.SetIsNullable(true);
    newColumn.SetDataType(name);
    ColumnDefinition column = newColumn;
    AddColumnMapping(column);
    return column;
  }

  /// <summary>
  /// Only user-defined columns can be removed; a mapped column makes this return false without
  /// touching the list.
  /// </summary>
  public bool RemoveColumnMapping(ColumnDefinition column) => column.IsUserDefined() && columnMappings.Remove(column);

  public void ClearColumnMappings() => columnMappings.Clear();

  public bool HasColumnMappings() => GetColumnMappings().Count > 0;

  [JsonIgnore]
  public ColumnDefinition[] ColumnMappingsArray {
    get => columnMappingsArray;
    set => columnMappingsArray = value;
  }

  /// <summary>
  /// An exact name match wins. Only when none exists is the list scanned again with EqualsSimple.
  /// </summary>
  public ColumnDefinition FindColumnByName(string name) =>
    GetColumnMappings().FirstOrDefault(column => column.GetColumnName() == name) ??
    GetColumnMappings().FirstOrDefault(column => column.GetColumnName().EqualsSimple(name));

  /// <summary>
  /// Uses an exact, ordinal match only, and a null name returns null without scanning. Duplicate
  /// names resolve to the first mapping.
  /// </summary>
  public ColumnDefinition FindColumnMapping(string name) {
    if (name == null)
      return null;
    return GetColumnMappings().FirstOrDefault(column => column.GetColumnName() == name);
  }

  /// <summary>
  /// Compares exactly against the target name held by GetDataType. Distribution clauses rely on
  /// this to reach a mapping from a target column name.
  /// </summary>
  public ColumnDefinition FindColumnByTargetName(string name) => GetColumnMappings().FirstOrDefault(column => column.GetDataType() == name);

  /// <summary>
  /// Selection is the IsNullable flag, which the processing methods set from their selection test.
  /// </summary>
  public ColumnDefinition[] GetSelectedColumns() => GetColumnMappings().Where(static column => column.IsNullable()).ToArray();

  public IEnumerable<string> GetSelectedColumnNames() => GetSelectedColumns().Select(column => column.GetColumnName());

  public IEnumerable<string> GetSelectedColumnNamesExpanded() => GetSelectedColumns().Select(static column => column.GetDataType());

  /// <summary>
  /// Writable columns are selected and not user-defined. They also pass a WhereOrFalse step that
  /// tests for computed target columns, switched by GetUseComputeExpressions.
  /// </summary>
  public IEnumerable<ColumnDefinition> GetWritableColumns() =>
    GetColumnMappings().Where(static column => column.IsNullable() && !column.IsUserDefined())
      .WhereOrFalse(static column => column.TargetColumn2 is not { IsComputed: true }, GetUseComputeExpressions());

  public IEnumerable<ColumnDefinition> GetVisibleColumns() => GetColumnMappings().Where(static column => column.IsNullable() && !column.IsUserDefined());

  /// <summary>
  /// Returns the source column objects of the writable mappings, skipping mappings without one.
  /// GetComputedColumns does the same for target columns.
  /// </summary>
  public TableColumn[] GetNonComputedColumns() => GetWritableColumns().Select(static column => column.SourceColumn2).Where(static column => column is not null).ToArray();

  public TableColumn[] GetComputedColumns() => GetWritableColumns().Select(static column => column.TargetColumn2).Where(static column => column is not null).ToArray();

  public TableColumn[] GetColumnsByTargetPolicy() => GetVisibleColumns().Select(column => column.SourceColumn2).Where(static column => column is not null).ToArray();

  public TableColumn[] GetColumnsByLob() => GetVisibleColumns().Select(column => column.TargetColumn2).Where(static column => column is not null).ToArray();

  public string[] GetColumnNames() => GetWritableColumns().Select(column => column.GetColumnName()).ToArray();

  public string[] GetColumnNamesTransformed() => GetWritableColumns().Select(static column => column.GetDataType()).ToArray();

  public IEnumerable<ColumnDataType> ColumnDataTypes =>
    GetWritableColumns().Select(static column => column.SourceColumn2?.DataType).Where(static dataType => dataType is not null);

  public ColumnDataType[] GetColumnDataTypes() =>
    GetWritableColumns().Select(column => column.TargetColumn2?.DataType).Where(static dataType => dataType is not null).ToArray();

  public ColumnType[] GetColumnTypes() => ColumnDataTypes.Select(dataType => dataType.ColumnType).ToArray();

  public ColumnType[] GetColumnTypesInternal() => GetColumnDataTypes().Select(static dataType => dataType.ColumnType).ToArray();

  /// <summary>
  /// Source-side expressions use the source column name, type and NotNull. GetSqlExpressions below
  /// builds the target side from the target name, target type and the mapping's NotNull.
  /// </summary>
  public string[] GetColumnSqlStrings(IDatabase database) =>
    GetWritableColumns().Select(column => database.SqlExpressionColumnStringContent(column.GetColumnName(), column.SourceColumn2.DataType, column.SourceColumn2.NotNull, false)).ToArray();

  public string[] GetSqlExpressions(IDatabase database) =>
    GetWritableColumns().Select(column => database.SqlExpressionColumnStringContent(column.GetDataType(), column.TargetColumn2.DataType, column.GetNotNull(), false)).ToArray();

  /// <summary>
  /// A null table gives null. An exact FindColumn hit is returned; otherwise names are compared
  /// after NormalizeName strips three fixed substrings, ignoring case ordinally. A miss is logged
  /// with the context and returns null.
  /// </summary>
  private static TableColumn FindExistingColumn(Table table, string name, string context) {
    if (table is null)
      return null;

    TableColumn column = table.FindColumn(name);
    if (column is not null)
      return column;

    string normalized = NormalizeName(name);
    column = table.Columns.FirstOrDefault(candidate => string.Equals(normalized, NormalizeName(candidate.Name), StringComparison.OrdinalIgnoreCase));
    if (column is null)
      Util.Helper.DebugLog($"{ResourceStrings.GetString(-1948779565)}{context}{ResourceStrings.GetString(-1948779524)}{name}{ResourceStrings.GetString(-1948779548)}{table.Name}{ResourceStrings.GetString(-1948779627)}");

    return column;
  }

  /// <summary>
  /// Works like FindExistingColumn but rejects null names up front, and its fallback compares
  /// NormalizeNameLoose results with EqualsSimple. Callers treat the null returned on a miss as the
  /// signal to retry with a prefixed name.
  /// </summary>
  public static TableColumn FindTargetColumn(Table table, string name) {
    if (table is null)
      return null;
    if (name == null)
      return null;

    TableColumn column = table.FindColumn(name);
    if (column is not null)
      return column;

    string normalized = NormalizeNameLoose(name);
    column = table.Columns.FirstOrDefault(candidate => normalized.EqualsSimple(NormalizeNameLoose(candidate.Name)));
    if (column is null)
      Util.Helper.DebugLog($"{ResourceStrings.GetString(-1948779641)}{name}{ResourceStrings.GetString(-1948779548)}{table.Name}{ResourceStrings.GetString(-1948779627)}");

    return column;
  }

  /// <summary>
  /// Only a Unicode source changes anything. The four character types map to their national
  /// variants, and every other type passes through.
  /// </summary>
  private static ColumnType ToUnicodeType(IDatabase source, ColumnType type) {
    if (!source.IsUnicode)
      return type;

    return type switch {
      ColumnType.CHAR => ColumnType.NCHAR,
      ColumnType.VARCHAR => ColumnType.NVARCHAR,
      ColumnType.TEXT => ColumnType.NTEXT,
      _ => type
    };
  }

  /// <summary>
  /// Default keeps the source column's NotNull, and the other two values force it. An undefined
  /// enum value throws SwitchExpressionException.
  /// </summary>
  private static bool ResolveNotNull(TableColumn column, Nullability nullability) => nullability switch {
    Nullability.Default => column.NotNull,
    Nullability.Null => false,
    Nullability.NotNull => true,
    _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(nullability)
  };

  /// <summary>
  /// Identity is carried over only when the project creates tables.
  /// </summary>
  private static bool ResolveIncrementing(TableColumn column, bool createTables) => createTables && column.Incrementing;

  /// <summary>
  /// Narrows identity columns to integer types each target engine accepts. It changes the target
  /// data type object in place and refreshes the stored type name. Engines not listed are left
  /// unchanged.
  /// </summary>
  private static void AdjustIncrementingType(ref ColumnDefinition column, IEngine engine) {
    ColumnDataType sourceType = column.SourceColumn2.DataType;
    ColumnDataType targetType = column.TargetColumn2.DataType;
    switch (engine.Type) {
      case EngineType.Postgres:
        // Int and BigInt stay; anything else becomes Int.
        if (targetType.ColumnType is ColumnType.I4 or ColumnType.I8)
          return;
        targetType.ColumnType = ColumnType.I4;
        column.SetTypeName(targetType.TypeName);
        return;
      case EngineType.MySQL:
      case EngineType.MariaDB:
        // MySQL and MariaDB also accept the unsigned integer types.
        if (targetType.ColumnType is ColumnType.I4 or ColumnType.I8 or ColumnType.UI4 or ColumnType.UI8)
          return;
        targetType.ColumnType = ColumnType.I4;
        column.SetTypeName(targetType.TypeName);
        return;
      case EngineType.Firebird:
      case EngineType.Informix:
      case EngineType.SQLite:
        if (targetType.ColumnType is ColumnType.I4 or ColumnType.I8)
          return;
        // A scale-0 decimal source becomes BigInt above precision 12 and Int otherwise, while
        // other types keep their mapped type but still refresh the name. Example: DECIMAL(15,0)
        // becomes BigInt, and DECIMAL(10,0) becomes Int.
        if (sourceType.ColumnType == ColumnType.DECIMAL && sourceType.Scale == 0)
          targetType.ColumnType = sourceType.Precision > 12 ? ColumnType.I8 : ColumnType.I4;
        column.SetTypeName(targetType.TypeName);
        return;
      case EngineType.SQLServer:
      case EngineType.Synapse:
        if (targetType.ColumnType is ColumnType.I4 or ColumnType.I8)
          return;
        targetType.ColumnType = ColumnType.I4;
        column.SetTypeName(targetType.TypeName);
        return;
      case EngineType.Databricks:
        // Delta Lake always uses BigInt for identity columns.
        if (targetType.ColumnType != ColumnType.I8) {
          targetType.ColumnType = ColumnType.I8;
          column.SetTypeName(targetType.TypeName);
        }
        return;
    }
  }

  /// <summary>
  /// The source and target arrays drop nulls separately. They line up by position only when each
  /// writable mapping has both columns.
  /// </summary>
  public LoaderColumnMappingSet CreateColumnMappingSet() => new(GetNonComputedColumns(), GetComputedColumns());

  private string versioningColumnName;

  public string VersioningColumnName {
    get => versioningColumnName;
    set => versioningColumnName = value;
  }

  /// <summary>
  /// Resolved on each read by exact source name. It is null when the name is unset or unmatched,
  /// which ValidateTableSettings rejects for Transfer projects.
  /// </summary>
  public ColumnDefinition VersioningColumn => FindColumnMapping(VersioningColumnName);

  /// <summary>
  /// Logs a missing column with the context and source table name, and returns false so the loops
  /// skip it.
  /// </summary>
  private bool CheckColumnExists(object column, string columnName, string context) {
    if (column == null) {
      Util.Helper.DebugLog($"{context}{ResourceStrings.GetString(-1948779610)}{columnName}{ResourceStrings.GetString(-1948779548)}{GetSourceName()}{ResourceStrings.GetString(-1948779698)}");
      return false;
    }

    return true;
  }

  private bool ValidateColumnType(TableColumn column, string context) {
    // Computed columns always pass. Others need a non-null data type flagged Valid, and the log
    // message says which of the two failed.
    if (!column.IsComputed) {
      ColumnDataType dataType = column.DataType;
      if (dataType is null || !dataType.Valid) {
        string reason = column.DataType is null ? ResourceStrings.GetString(-1948779748) : ResourceStrings.GetString(-1948779668);
        Util.Helper.DebugLog($"{ResourceStrings.GetString(-1948779753)}{context}{ResourceStrings.GetString(-1948779610)}{column.Name}{ResourceStrings.GetString(-1948779548)}{GetSourceName()}{ResourceStrings.GetString(-1948779721)}{reason}{ResourceStrings.GetString(-1948809089)}");
        return false;
      }
    }

    return true;
  }

  private static void InitializeUserDefinedColumn(ColumnDefinition column, IDatabase database) {
    // User-defined columns have no source, so the target column is built only from the values
    // stored on the mapping.
    column.SourceColumn2 = null;
    column.TargetColumn2 = Creator.NewColumn(database.Engine, column.GetDataType());
    column.TargetColumn2.NotNull = column.GetNotNull();
    column.TargetColumn2.ParseTypeName(column.GetTypeName());
    column.TargetColumn2.DataType.Precision = column.GetPrecision();
    column.TargetColumn2.DataType.Scale = column.GetScale();
    column.TargetColumn2.Comment = column.GetComment();
    // The stored default text is parsed by the target engine, and an engine-specific result is
    // downgraded to DefaultEngineValue.
    column.TargetColumn2.Default = (IDefaultValue)database.Engine.ParseDefaultValue(column.DefaultValue, column.TargetColumn2.DataType.ColumnType);
    if (column.TargetColumn2.Default.Type == DefaultValueType.LiteralString)
      column.TargetColumn2.Default.Type = DefaultValueType.LiteralString;
  }

  #endregion

  /// <summary>
  /// Prepare the column mappings of this table for the given source and target databases
  /// </summary>
  public void ReplicateTable(ReplicationProjectType projectType, ReplicationSettings settings, IDatabase source, IDatabase target, ExecutionOptions options) {
    // The settings, databases and options travel as one struct passed by ref through the
    // processing methods.
    ReplicationState state = new() { Settings = settings, Source = source, Target = target, Options = options };
    try {
      SetProjectType(projectType);
      ProjectOptions = state.Settings;

      TableLookupState lookup;
      // An unknown source table ends the call silently after the project type and options are set,
      // leaving the mappings unchanged.
      lookup.SourceTable = state.Source.FindTable(GetSourceName());
      if (lookup.SourceTable is null)
        return;

      // Conversion-capable project types create or bind target columns; the others only bind to
      // columns that already exist.
      if (GetProjectType().HasConversion())
        ProcessConversion(ref state, ref lookup);
      else
        ProcessReplication(ref state, ref lookup);
    }
    catch (Exception ex) {
      // Any exception is logged with the table name and not rethrown, so one failing table does
      // not stop the caller's loop.
      Util.Helper.DebugLog($"{ResourceStrings.GetString(-1948780323)}{GetSourceName()}{ResourceStrings.GetString(-1948780347)}{ex.Message}", ex, null, ResourceStrings.GetString(-1948780304));
    }
  }

  /// <summary>
  /// Align column types with the referenced columns of other tables
  /// </summary>
  public void ResolveForeignKeys(ReplicationTable[] tables) {
    // Skips tables whose column types are fixed by hand or by an existing target, and tables
    // without foreign keys. Every table's mappings must already be prepared, since types are
    // copied from the referenced table's mappings.
    if (IsManuallyMapped() || GetTableCreation() == TableCreation.ExpectExisting || foreignKeys.Count == 0)
      return;

    foreach (ForeignKeyDefinition foreignKey in foreignKeys) {
      // Referenced tables are matched by source name, and a key to a table outside the array is
      // skipped.
      ReplicationTable foreignTable = tables.FirstOrDefault(table => table.GetSourceName() == foreignKey.ForeignTableName);
      if (foreignTable == null)
        continue;

      // Columns are paired by index across the key's source and foreign column arrays.
      for (int i = 0; i < foreignKey.SourceForeignColumns.Length; i++) {
        ColumnDefinition column = FindColumnMapping(foreignKey.SourceColumns[i]);
        ColumnDefinition foreignColumn = foreignTable.FindColumnMapping(foreignKey.SourceForeignColumns[i]);
        // Type details are copied only when the referenced column has a type name and the two
        // names differ under EqualsSimple. The child column then carries the parent's type name,
        // user type, element type, precision and scale.
        if (column != null && foreignColumn != null && foreignColumn.GetTypeName().HasContent() && !column.GetTypeName().EqualsSimple(foreignColumn.GetTypeName())) {
          column.SetTypeName(foreignColumn.GetTypeName());
          column.SetUserTypeName(foreignColumn.GetUserTypeName());
          column.ElementType = foreignColumn.ElementType;
          column.SetPrecision(foreignColumn.GetPrecision());
          column.SetScale(foreignColumn.GetScale());
          if (column.TargetColumn2?.DataType is not null) {
            ColumnDataType dataType = column.TargetColumn2.DataType;
            // The ColumnType changes only when the copied type name resolves to a definition; an
            // unresolved name leaves the old value in place.
            ColumnType type = dataType.FindDefinition(column.GetTypeName())?.ColumnType ?? default;
            if (type != default)
              dataType.ColumnType = type;
            dataType.UserTypeName = column.GetUserTypeName();
            dataType.Precision = column.GetPrecision();
            dataType.Scale = column.GetScale();
            dataType.ArrayElementType = dataType.ArrayElementType?.Clone();
            dataType.Values = dataType.Values;
          }
        }
      }
    }
  }

  public static QualifiedName ResolveQualifiedName(QualifiedName name, IDatabase source, IDatabase target, ReplicationSettings settings, bool findExisting) {
    // The configured object prefix is prepended before schema mapping with the configured suffix.
    name = name.NamePrepend(settings.GetObjectPrefix());
    QualifiedName mapped = Meta.Helper.SchemaMappedName(name, source, target, settings.GetObjectSuffix(), settings.GetLogPath(), settings.GetLogName());
    // Falls back to the target's default schema in two cases. The first is an Oracle target that
    // lacks the mapped schema. The second is a name without a schema on a target that supports
    // schemas or is Fabric, with a default schema set.
    if (mapped.HasParent() && target.Engine.Type.IsOracleEngine() && !target.SchemaExists(mapped.Parent) ||
      !mapped.HasParent() && (target.Engine.SupportsSchemas || target.Engine.Type == EngineType.FabricWarehouse) && target.DefaultSchema.HasContent())
      mapped = mapped.WithParent(target.DefaultSchema);

    mapped = target.Sanitized(mapped, -1);
    mapped = target.ApplyCasing(mapped, settings.GetCasingMode());
    mapped = QualifiedName.ParsedCaseSensitivity(mapped, target.NameComparisonMode);

    // For existing tables a second candidate is built without the default-schema step and with a
    // different sanitize argument. It is matched against the target's table names by EqualsSimple,
    // and no match keeps the mapped name.
    if (findExisting) {
      QualifiedName candidate = Meta.Helper.SchemaMappedName(name, source, target, settings.GetObjectSuffix(), settings.GetLogPath(), settings.GetLogName());
      candidate = target.Sanitized(candidate, 10000);
      candidate = target.ApplyCasing(candidate, settings.GetCasingMode());
      candidate = QualifiedName.ParsedCaseSensitivity(candidate, target.NameComparisonMode);
      mapped = target.Tables.FirstOrDefault(table => table?.Name?.ToString() is { } text && text.EqualsSimple(candidate))?.Name ?? mapped;
    }

    return mapped;
  }

  #region cutoff info

  public bool IsUsingCustomComparisonKey() => usingCustomComparisonKey;

  public void SetUsingCustomComparisonKey(bool value) => usingCustomComparisonKey = value;

  /// <summary>
  /// Sets the best comparison key for a given table
  /// </summary>
  /// <param name="sourceTable"></param>
  public void ResolveKeys(Table sourceTable) {
    // The natural key is recomputed on every call from the source table: the first primary or
    // unique key, else an incrementing column.
    GetTableSettings().Keys = sourceTable.GetColumnsInFirstPrimaryOrUniqueKeyOrIncrementing();

    // A non-empty custom key is kept. When it equals the natural key the custom flag is cleared,
    // so the next call replaces it like any default key.
    if (IsUsingCustomComparisonKey() && GetSourceComparisonKey()?.Length > 0) {
      if (GetSourceComparisonKey().AsSpan().SequenceEqual(GetTableSettings().Keys))
        SetUsingCustomComparisonKey(false);
      return;
    }

    // Without a custom key, the comparison key is the natural key, or every selected column name
    // when the table has none. Example: no primary key with a, b and c selected gives [a, b, c].
    SetSourceComparisonKey(Util.Extensions.ArrayExtensions.HasItems(GetTableSettings().Keys) ? GetTableSettings().Keys : GetSelectedColumnNames().ToArray());

    SetUsingCustomComparisonKey(false);
  }

  #endregion

  private readonly List<IndexDefinition> indexes = [];

  public IndexDefinition[] GetIndexes() => indexes.ToArray();

  public void AddIndex(IndexDefinition index) => indexes.Add(index);

  public void ClearIndexes() => indexes.Clear();

  /// <summary>
  /// An index qualifies only when its type is listed and all of its columns are selected.
  /// </summary>
  private IEnumerable<IndexDefinition> FilterIndexes(IndexType[] types) => indexes.Where(index => types.Contains(index.Type) && index.CustomizedColumns.All(column => GetSelectedColumnNames().Contains(column.Name)));

  private IEnumerable<IndexDefinition> FilterIndexes(IndexSubType[] subTypes) => indexes.Where(index => subTypes.Contains(index.SubType) && index.CustomizedColumns.All(column => GetSelectedColumnNames().Contains(column.Name)));

  private readonly List<ForeignKeyDefinition> foreignKeys = [];

  public ForeignKeyDefinition[] GetForeignKeys() => foreignKeys.ToArray();

  public void AddForeignKey(ForeignKeyDefinition foreignKey) => foreignKeys.Add(foreignKey);

  public void ClearForeignKeys() => foreignKeys.Clear();

  /// <summary>
  /// Used for removing dependencies during table creation
  /// </summary>
  public QualifiedName[] GetForeignKeyTableNames() => foreignKeys.Select(static foreignKey => foreignKey.ForeignTableName).ToArray();

  public bool HasSelfReferencingKeys() => foreignKeys.Any(static foreignKey => foreignKey.IsSelfReferencing);

  #region loader_utility only

  private string extraDdl;

  private bool usingCustomComparisonKey;

  private string[] sourceComparisonKey = [];

  public string GetExtraDdl() => extraDdl;

  public void SetExtraDdl(string value) => extraDdl = value;

  public string[] GetSourceComparisonKey() => sourceComparisonKey;

  /// <summary>
  /// Null is stored as an empty array, so readers never get null.
  /// </summary>
  public void SetSourceComparisonKey(string[] value) => sourceComparisonKey = value ?? [];

  /// <summary>
  /// FindSelectedColumn yields null for key names that are unselected or unknown. The result
  /// therefore keeps the key's length and can hold nulls.
  /// </summary>
  public ColumnDefinition[] GetSourceComparisonColumns() => GetSourceComparisonKey().Select(FindSelectedColumn).ToArray();

  #endregion

  private string sourceWhereClause;

  public string SourceWhereClause {
    get => sourceWhereClause;
    set => sourceWhereClause = value;
  }

  private string targetWhereClause;

  public string TargetWhereClause {
    get => targetWhereClause;
    set => targetWhereClause = value;
  }

  private string sourceWhereResolved;

  [JsonIgnore]
  public string SourceWhereResolved {
    get => sourceWhereResolved;
    set => sourceWhereResolved = value;
  }

  private string targetWhereResolved;

  [JsonIgnore]
  public string TargetWhereResolved {
    get => targetWhereResolved;
    set => targetWhereResolved = value;
  }

  private string sourceFilterPrepared;

  [JsonIgnore]
  public string SourceFilterPrepared {
    get => sourceFilterPrepared;
    set => sourceFilterPrepared = value;
  }

  private string targetFilterPrepared;

  [JsonIgnore]
  public string TargetFilterPrepared {
    get => targetFilterPrepared;
    set => targetFilterPrepared = value;
  }

  #region slices info

  private int sliceCount = 1;

  public int GetSliceCount() => sliceCount;

  /// <summary>
  /// Negative counts are clamped to 0, so -3 becomes 0; zero itself is allowed.
  /// </summary>
  public void SetSliceCount(int value) => sliceCount = Math.Max(value, 0);

  private string sliceColumn;

  public string SliceColumn {
    get => sliceColumn;
    set => sliceColumn = value;
  }

  /// <summary>
  /// Get the slicing column
  /// </summary>
  /// <param name="sourceTable">Source table</param>
  /// <returns>The configured slice column, else the first hash distribution column, else the slicing column of the source table</returns>
  public string GetSliceColumnOrDefault(Table sourceTable) =>
    SliceColumn.HasContent() ? SliceColumn
    : GetTableSettings().DistributionPolicy.HasContent() && GetTableSettings().HashDistributionColumns?.Any() == true ? GetTableSettings().HashDistributionColumns[0]
    : sourceTable?.GetColumnsInFirstPrimaryOrUniqueKeyOrIncrementing().FirstOrDefault();

  private bool slicedIngest;

  public bool IsSlicedIngest() => slicedIngest;

  public void SetSlicedIngest(bool value) => slicedIngest = value;

  #endregion

  /// <summary>
  /// Notes explaining distribution and indexing choices. BuildTableDdl and BuildDistributionClause
  /// write them, and ConfigureForOperation clears them.
  /// </summary>
  public readonly ConcurrentDictionary<InfoType, string> infoNotes = new();

  #region ingestion code

  private bool ingestionCodeUseCustom;

  public bool IsIngestionCodeCustom() => ingestionCodeUseCustom;

  public void SetIngestionCodeCustom(bool value) => ingestionCodeUseCustom = value;

  private string ingestionCode;

  public string IngestionCodeCustom {
    get => ingestionCode;
    set => ingestionCode = value;
  }

  private List<(string SourceArgs, string SourceDelimiter, string TargetArgs, string TargetDelimiter)> infoRows = [];

  [JsonIgnore]
  public List<(string SourceArgs, string SourceDelimiter, string TargetArgs, string TargetDelimiter)> InfoRows { get => infoRows; private set => infoRows = value; }

  private string sourceIngestionCode;

  public string GetSourceIngestionCode() => sourceIngestionCode;

  private void SetSourceIngestionCode(string value) => sourceIngestionCode = value;

  private string targetIngestionCode;

  public string GetTargetIngestionCode() => targetIngestionCode;

  private void SetTargetIngestionCode(string value) => targetIngestionCode = value;

  #endregion

  /// <summary>
  /// Instantiate from Xml data
  /// </summary>
  /// <param name="projectType">Type of the project</param>
  /// <param name="node">XmlNode containing Replication data</param>
  /// <returns>A new instance of Repl</returns>
  public static ReplicationTable ParseTableFromXml(ReplicationProjectType projectType, XmlNode node) {
    // A node without attributes throws, but missing individual attributes are tolerated.
    XmlAttributeCollection attributes = node.Attributes ?? throw new Exception(ResourceStrings.GetString(-1948806477));

    // Convert.ToBoolean treats a missing attribute as false. It throws FormatException on text it
    // cannot read, and nothing here catches that.
    ReplicationTable table = new ReplicationTable(projectType, QualifiedName.SqlServerParse(attributes[ResourceStrings.GetString(-1948796041)]?.InnerText));
    table.SetIsSelected(Convert.ToBoolean(attributes[ResourceStrings.GetString(-1948780037)]?.InnerText));
    table.SetTargetName(QualifiedName.SqlServerParse(attributes[ResourceStrings.GetString(-1948796139)]?.InnerText));

    // When present, the database alias attribute is attached to the parsed source name.
    if (attributes[ResourceStrings.GetString(-1948780054)] != null)
      table.SetSourceName(table.GetSourceName().WithDatabaseAlias(attributes[ResourceStrings.GetString(-1948780054)].InnerText));

    table.SetIsManuallyMapped(Convert.ToBoolean(attributes[ResourceStrings.GetString(-1948780138)]?.InnerText));

    // Optional attributes override the field defaults only when present. Absent ones keep, for
    // example, Everything copying and index creation switched on.
    if (attributes[ResourceStrings.GetString(-1948794226)] != null)
      table.SetTableCreation(attributes[ResourceStrings.GetString(-1948794226)].InnerText.ToEnum(TableCreation.Recreate));
    if (attributes[ResourceStrings.GetString(-1948792546)] != null) {
      // A data-copying value that fails with ArgumentOutOfRangeException turns copying off and
      // deselects the table rather than failing the load.
      try {
        table.SetDataCopying(attributes[ResourceStrings.GetString(-1948792546)].InnerText.ToEnum(DataCopying.None));
      }
      catch (ArgumentOutOfRangeException ex) {
        table.SetDataCopying(DataCopying.None);
        table.SetIsSelected(false);
        Util.Helper.DebugLog(ex, null, ResourceStrings.GetString(-1948780157));
      }
    }
    if (attributes[ResourceStrings.GetString(-1948792568)] != null)
      table.SetCreateIndexes(Convert.ToBoolean(attributes[ResourceStrings.GetString(-1948792568)].InnerText));
    if (attributes[ResourceStrings.GetString(-1948792524)] != null)
      table.SetCreateForeignKeys(Convert.ToBoolean(attributes[ResourceStrings.GetString(-1948792524)].InnerText));
    if (attributes[ResourceStrings.GetString(-1948780111)] != null)
      table.SetUsingCustomComparisonKey(Convert.ToBoolean(attributes[ResourceStrings.GetString(-1948780111)]?.InnerText));

    // Child elements are matched by name and unknown ones are ignored. A repeated element
    // overwrites the earlier value, except column lists, which append.
    foreach (XmlNode child in node.ChildNodes) {
      string value = child.InnerText;
      string name = child.Name;
      if (name == ResourceStrings.GetString(-1948780208))
        table.SourceWhereClause = value;
      else if (name == ResourceStrings.GetString(-1948788655))
        table.TargetWhereClause = value;
      else if (name == ResourceStrings.GetString(-1948780220))
        table.CustomTableOptions = value;
      else if (name == ResourceStrings.GetString(-1948780179))
        table.CutOffColumnName = value;
      else if (name == ResourceStrings.GetString(-1948780268))
        table.CutOffWarmValue = value;
      else if (name == ResourceStrings.GetString(-1948780286))
        table.CutOffHotValue = value;
      else if (name == ResourceStrings.GetString(-1948780241)) {
        foreach (XmlNode columnNode in child.ChildNodes)
          table.AddColumnMapping(ColumnDefinition.FromXmlAttributes(columnNode));
      }
      else if (name == ResourceStrings.GetString(-1948778787))
        table.SetSourceComparisonKey(child.ChildNodes.Cast<XmlNode>().Select(static key => key.InnerText).ToArray());
    }
    // Make sures that the data comparison key is left configured back again on legacy configurations
    if (!table.IsUsingCustomComparisonKey())
      table.GetTableSettings().Keys = table.GetSourceComparisonKey();

    return table;
  }

  /// <summary>
  /// Instantiate from Xml data
  /// </summary>
  /// <param name="node">XmlNode containing Conversion data</param>
  /// <returns>A new instance of Repl</returns>
  public static ReplicationTable ParseTableFromXmlNode(XmlNode node) {
    // Reads the conversion layout. The project type is always ContentConversion, names and flags
    // come from child elements instead of attributes, and columns are read with FromXmlChildren.
    XmlAttributeCollection attributes = node.Attributes ?? throw new Exception(ResourceStrings.GetString(-1948806477));

    QualifiedName sourceName = QualifiedName.SqlServerParse(attributes[ResourceStrings.GetString(-1948804622)]?.InnerText);

    ReplicationTable table = new ReplicationTable(ReplicationProjectType.CsvToDb, sourceName);
    table.SetIsSelected(Convert.ToBoolean(attributes[ResourceStrings.GetString(-1948799804)]?.InnerText));
    // Unmatched element names are skipped; the comparison key element is still read for older
    // files.
    foreach (XmlNode child in node.ChildNodes) {
      string name = child.Name;

      #region handle original configurations

      if (name == ResourceStrings.GetString(-1948806626))
        table.SetTargetName(QualifiedName.SqlServerParse(child.InnerText));
      else if (name == ResourceStrings.GetString(-1948806197))
        table.SetUsingCustomComparisonKey(Convert.ToBoolean(child.InnerText));
      else if (name == ResourceStrings.GetString(-1948778809))
        table.SetIsManuallyMapped(Convert.ToBoolean(child.InnerText));
      else if (name == ResourceStrings.GetString(-1948778771))
        table.SourceWhereClause = child.InnerText;
      else if (name == ResourceStrings.GetString(-1948778856))
        table.TargetWhereClause = child.InnerText;
      else if (name == ResourceStrings.GetString(-1948780241)) {
        foreach (XmlNode columnNode in child.ChildNodes)
          table.AddColumnMapping(ColumnDefinition.FromXmlChildren(columnNode));
      }
      // For legacy support
      else if (name == ResourceStrings.GetString(-1948806156))
        table.SetSourceComparisonKey(child.ChildNodes.Cast<XmlNode>().Select(static key => key.InnerText).ToArray());

      #endregion
    }

    // Make sures that the data comparison key is left configured back again on legacy configurations
    if (!table.IsUsingCustomComparisonKey())
      table.GetTableSettings().Keys = table.GetSourceComparisonKey();

    return table;
  }

  /// <summary>
  /// Checks run in a fixed order and the first failure's message is returned; null means every
  /// check passed. Selected columns are those whose IsNullable flag is set.
  /// </summary>
  public string ValidateTableSettings(EngineType engineType) {
    string error = null;

    ColumnDefinition[] selected = GetColumnMappings().Where(column => column.IsNullable()).ToArray();

    // A missing target name yields a message that depends on whether the table is recreated.
    if (GetTargetName().IsNullOrEmpty()) {
      error = GetTableCreation() == TableCreation.Recreate ? ResourceStrings.GetString(-1948778843) : ResourceStrings.GetString(-1948778869);
    }
    else if (selected.Length == 0) {
      error = ResourceStrings.GetString(-1948778882);
    }
    else if (selected.Any(static column => column.GetDataType().IsNullOrWhiteSpace())) {
      error = ResourceStrings.GetString(-1948778980);
    }
    else if (selected.Any(static column => column.GetTypeName().IsNullOrEmpty() && column.ElementType.IsNullOrEmpty())) {
      error = ResourceStrings.GetString(-1948778946);
    }
    else if (selected.GroupBy(static column => column.GetDataType()).Any(group => group.Count() > 1)) {
      error = ResourceStrings.GetString(-1948778539);
    }
    else if (selected.Any(static column => column.IsUserDefined()) && GetTableCreation() != TableCreation.Recreate) {
      error = ResourceStrings.GetString(-1948778516);
    }
    else if (selected.Any(column => column.IsUserDefined() && column.GetNotNull() && column.DefaultValue.IsNullOrWhiteSpace())) {
      error = ResourceStrings.GetString(-1948778580);
    }
    else if (GetProjectType() == ReplicationProjectType.ReplicationByRowVersion && VersioningColumn == null) {
      error = ResourceStrings.GetString(-1948778630);
    }
    else if (GetTableCreation() == TableCreation.Recreate && engineType.IsMySqlEngine()) {
      // Make sure it can be created on MySQL
      IEngine engine = EngineTypeExtensions.CreateEngine(EngineType.MariaDB);
      TableColumn parser = Creator.NewColumn(engine, ResourceStrings.GetString(-1948802776));
      error = MySqlEngine.ValidateRowSize(selected.Select(column => new SimpleDataType(parser.ParseTypeName(column.GetTypeName())) { Precision = column.GetPrecision(), Scale = column.GetScale() }).ToArray());
    }
    else if (engineType.IsSpannerEngine() && GetProjectType().HasConversion() && GetTableCreation() == TableCreation.Recreate && GetSourceComparisonKey().IsEmpty())
      error = ResourceStrings.GetString(-1948778723);

    return error;
  }

  public string GetKeyWarning() {
    string warning = null;

    // Warns only when there is neither a natural key nor a custom key. Even then it warns only for
    // replication projects, or for conversions that copy deltas or compare records.
    if (GetTableSettings().Keys.IsNullOrEmpty() && !IsUsingCustomComparisonKey()) {
      if (GetProjectType().HasReplication() ||
        GetProjectType().HasConversion() && (GetDataCopying() == DataCopying.Delta || GetDataValidation() == DataValidation.RecordComparison))
        warning = ResourceStrings.GetString(-1948778692);
    }

    return warning;
  }

  #region state

  private int state;

  public int GetState() => state;

  public void SetState(int value) => state = value;

  #endregion

  // The table's number in the current run, which MetadataLoader assigns; work
  // items carry it as their source slice and log records as their table position.
  private int runId;

  public int GetRunId() => runId;

  public void SetRunId(int value) => runId = value;

  [JsonIgnore]
  public ReplicationSettings ProjectOptions { get; set; }

  private ReplicationProjectType projectType;

  private QualifiedName sourceName;

  private QualifiedName targetName;

  public ReplicationProjectType GetProjectType() => projectType;

  private void SetProjectType(ReplicationProjectType value) => projectType = value;

  public QualifiedName GetSourceName() => sourceName;

  public void SetSourceName(QualifiedName value) => sourceName = value;

  public QualifiedName GetTargetName() => targetName;

  public void SetTargetName(QualifiedName value) => targetName = value;

  /// <summary>
  /// A new table starts with an empty target name, which ValidateTableSettings reports until one is
  /// set.
  /// </summary>
  public ReplicationTable(ReplicationProjectType projectType, QualifiedName sourceName) {
    SetProjectType(projectType);
    SetSourceName(sourceName);
    SetTargetName(QualifiedName.Empty);
  }

  /// <summary>
  /// Prepares the table for one run. Notes and counters are reset, project values are copied into
  /// per-table options unless the table is manually mapped, and where clauses are resolved only for
  /// selected tables.
  /// </summary>
  public void ConfigureForOperation(ReplicationProjectType projectType, ReplicationOperation operation, ReplicationSettings settings) {
    ProjectOptions = settings;

    // Statistics
    infoNotes.Clear();

    GetProgressCounters().Reset();
    SetComparisonStatsBackup(new RecordStatistics());
    // Compared-diff replication and recovery keep the previous comparison statistics; every other
    // operation starts from empty ones.
    if (operation is not (ReplicationOperation.ComparedDiffReplication or ReplicationOperation.Recovery))
      SetComparisonStats(new RecordStatistics());
    // The plain load's temperature, as the field starts (006's enum begins with Hot, not Cold).
    SetStorageTemperature(Meta.FileStorage.StorageTemperature.Cold);
    // The partition count is taken before the expressions may be cleared below, so it reflects the
    // expressions held on entry.
    GetProgressCounters().GetResult().Partitions = GetPartitionCount();

    if (IsSelected()) {
      // Selected tables merge their own where clauses with project-level ones, while unselected
      // tables get all three resolved filters cleared.
      SourceWhereResolved = Util.Helper.MergeWhereClauses(SourceWhereClause, ProjectOptions.GetTargetTable());
      TargetWhereResolved = Util.Helper.MergeWhereClauses(TargetWhereClause, ProjectOptions.GetTargetDatabase());
      // handle versioning filter conditions
      EffectiveSourceWhere = SourceWhereResolved;
    }
    else
      SourceWhereResolved = TargetWhereResolved = EffectiveSourceWhere = null;

    bool isReplication = projectType.HasReplication();
    // Every project type except Conversion starts from ExpectExisting. Outside replication, the
    // settings may override this for tables not mapped by hand.
    if (projectType != ReplicationProjectType.Conversion)
      SetTableCreation(TableCreation.ExpectExisting);

    if (!IsManuallyMapped()) {
      SetDataCopying(ProjectOptions.GetDataCopying());
      SetUseUserDataTypes(ProjectOptions.GetUserDataTypesEnabled());
      SetSliceCount(ProjectOptions.GetRetryCount());
      SliceColumn = ProjectOptions.GetSourceFilter();
      SetSlicedIngest(ProjectOptions.GetSlicedIngest());
      SetDataValidation(ProjectOptions.GetDataValidation());
    }

    // Replication never creates or changes target structure, so preservation, index, foreign-key
    // and computed-column options are switched off even for manually mapped tables.
    if (isReplication) {
      // No table creation for replication
      SetPreserveData(false);
      SetCreateIndexes(false);
      SetCreateForeignKeys(false);
      SetUseComputeExpressions(false);

      if (!IsManuallyMapped())
        VersioningColumnName = ProjectOptions.GetTargetSchema();
    }
    else {
      if (!IsManuallyMapped()) {
        SetTableCreation(ProjectOptions.GetTableCreation());
        SetTableIndexing(ProjectOptions.GetTableIndexing());
        SetCreateIndexes(ProjectOptions.GetIndexesEnabled());
        SetCreateForeignKeys(ProjectOptions.GetForeignKeysEnabled());
        SetUseComputeExpressions(ProjectOptions.GetComputedColumnsEnabled());
      }

      // Copy modes other than Everything and None (those that keep the target's rows, as the
      // settings' own rule has it) disable index and foreign-key creation and drop partition
      // filters, manual mapping or not.
      if (GetDataCopying() is not (DataCopying.Everything or DataCopying.None)) {
        SetCreateIndexes(false);
        SetCreateForeignKeys(false);

        SetPartitionWhereExpressions([]);
      }

      // Target filters are cleared for every non-replication run.
      TargetWhereResolved = null;

      // Operator precedence gives (ExpectExisting and copying None or Delta) or the project's
      // preserve flag. Example: ExpectExisting with Everything preserves data only when the
      // setting asks for it.
      SetPreserveData(GetTableCreation() == TableCreation.ExpectExisting && GetDataCopying() is DataCopying.None or DataCopying.Delta || settings.GetPreserveData());
    }
  }

  /// <summary>
  /// Overwrites all per-table state from the plan. Column mappings are rebuilt from plan.Columns,
  /// which may be null, while plan.Indexes and plan.Constraints must be non-null because AddRange
  /// throws on null.
  /// </summary>
  public void ApplyTableMapping(TableReplicationPlan plan) {
    SetSourceName(plan.Name);

    SetTableSettings(plan.SourceTableData);

    SetTargetName(plan.TargetName);

    SetIsSelected(plan.IsSelected);
    SetIsManuallyMapped(plan.IsManuallyMapped);

    SetTableCreation(plan.TableCreation);
    SetTableIndexing(plan.TableIndexing);
    SetLoadMode(plan.LoadMode);

    SourceWhereClause = plan.SourceWhereClause;
    TargetWhereClause = plan.TargetWhereClause;

    SetDataCopying(plan.Copying);
    SetCreateIndexes(plan.CreateIndexes);
    SetCreateForeignKeys(plan.CreateForeignKeys);
    SetUseComputeExpressions(plan.UseComputeExpressions);

    CustomTableOptions = plan.CustomTableOptions;
    SetDataValidation(plan.DataValidation);
    SetComparisonStats(plan.ComparisonStats);

    VersioningColumnName = plan.VersioningColumnName;

    SetPartitioningSourceOnly(plan.PartitioningSourceOnly);
    SetPartitionWhereExpressions(plan.PartitioningWhereExpressions);

    SetUsingCustomComparisonKey(plan.UsingCustomComparisonKey);
    SetSourceComparisonKey(plan.SourceComparisonKey);

    CutOffColumnName = plan.CutOff.ColumnName;
    CutOffWarmValue = plan.CutOff.WarmValue;
    CutOffHotValue = plan.CutOff.HotValue;
    SetStorageTemperature(plan.CutOff.StorageTemperature);

    SetSliceCount(plan.SliceCount);
    SliceColumn = plan.SliceColumn;

    SetIngestionCodeCustom(plan.IngestionCodeUseCustom);
    IngestionCodeCustom = plan.IngestionCodeCustom;

    ClearColumnMappings();
    if (plan.Columns != null)
      foreach (ColumnDefinition2 mapped in plan.Columns) {
        ColumnDefinition column = new(mapped.Name);
        column.SetColumnKind(mapped.IsUserDefined ? CustomizedColumnType.UserDefined : CustomizedColumnType.Mapped);
        column.SetIsNullable(mapped.IsSelected);
        column.SetDataType(mapped.TargetName);
        column.SetTypeName(mapped.TargetDatatypeName);
        column.ElementType = mapped.TargetArrayDataTypeName;
        // A missing precision or scale is stored as -1.
        column.SetPrecision(mapped.TargetPrecision.GetValueOrDefault(-1));
        column.SetScale(mapped.TargetScale.GetValueOrDefault(-1));
        column.SetNotNull(mapped.TargetNotNull);
        column.DefaultValue = mapped.TargetDefault;
        column.SetIncrementing(mapped.TargetIncrementing);
        column.SetComment(mapped.TargetComment);
        column.SetCollation(mapped.TargetCollation);
        column.SetCaseSpecific(mapped.TargetCaseSpecific);
        column.SetCharacterSet(mapped.TargetCharacterSet);
        column.SetUserTypeName(mapped.TargetUserTypeName);
        column.SetComputeExpression(mapped.TargetComputeExpression);
        AddColumnMapping(column);
      }

    indexes.Clear();
    indexes.AddRange(plan.Indexes);

    foreignKeys.Clear();
    foreignKeys.AddRange(plan.Constraints);
  }

  #region private

  /// <summary>
  /// Source alias, source name and target name joined by fixed resource separators.
  /// </summary>
  private string GetDisplayName() => $"{GetSourceName().DatabaseAlias}{ResourceStrings.GetString(-1948795189)}{GetSourceName()}{ResourceStrings.GetString(-1948779315)}{GetTargetName()}";

  /// <summary>
  /// Removes three fixed substrings so names can be compared without them. Null passes through as
  /// null, as the attribute tells the compiler.
  /// </summary>
  [return: NotNullIfNotNull(nameof(name))]
  internal static string? NormalizeName(string? name) => name?.Replace(ResourceStrings.GetString(-1948806353), string.Empty).Replace(ResourceStrings.GetString(-1948797376), string.Empty).Replace(ResourceStrings.GetString(-1948779328), string.Empty);

  /// <summary>
  /// Makes the same replacements without a null check, so a null name throws.
  /// </summary>
  internal static string NormalizeNameLoose(string name) => name.Replace(ResourceStrings.GetString(-1948806353), string.Empty).Replace(ResourceStrings.GetString(-1948797376), string.Empty).Replace(ResourceStrings.GetString(-1948779328), string.Empty);

  private void ProcessConversion(ref ReplicationState state, ref TableLookupState lookup) {
    // The source name takes the file path found on the actual source table.
    SetSourceName(GetSourceName().WithFilePath(lookup.SourceTable.Name.FilePath));
    ResolveKeys(lookup.SourceTable);

    ColumnProcessingState columnState;

    // Whether the target table exists is decided once per table and drives every column choice
    // below.
    columnState.TargetExists = ShouldSkipTableCreation(GetProjectType(), state.Settings);
    columnState.IdentityAssigned = false;
    columnState.TargetTable = null;
    // The source table's comment is kept as extra DDL.
    SetExtraDdl(lookup.SourceTable.Comment);

    ApplyDistribution(state.Source, lookup.SourceTable);

    if (!IsManuallyMapped()) {
      // Tables not mapped by hand get a mapped target name, with the target's default schema added
      // when it is still unqualified.
      SetTargetName(ResolveQualifiedName(GetSourceName(), state.Source, state.Target, state.Settings, false));
      if (!GetTargetName().HasParent() && state.Target.DefaultSchema.HasContent())
        SetTargetName(GetTargetName().WithParent(state.Target.DefaultSchema));
      QualifiedName existingName;
      // For an existing table the findExisting lookup is tried first and the plain mapped name
      // second. The target name becomes the found table's name, or null when nothing matches.
      if (columnState.TargetExists) {
        existingName = ResolveQualifiedName(GetSourceName(), state.Source, state.Target, state.Settings, true);
        columnState.TargetTable = state.Target.FindTableExisting(existingName, GetSourceName().Parent) ?? state.Target.FindTableExisting(GetTargetName(), GetSourceName().Parent);
        SetTargetName(columnState.TargetTable?.Name);
      }

      ProcessConvertedColumns(ref state, ref lookup, ref columnState);
    }
    else {
      // Manually mapped tables look up their stored target name directly.
      if (columnState.TargetExists) {
        columnState.TargetTable = state.Target.FindTable(GetTargetName());
        SetTargetName(columnState.TargetTable?.Name);
      }

      ProcessMappedColumns(ref state, ref lookup, ref columnState);
    }

    // When processing left no column selected, every mapping is selected.
    if (GetSelectedColumns().Length == 0)
      GetColumnMappings().ForEach(static column => column.SetIsNullable(true));

    // Only LoaderUtility and TableStats build table DDL during preparation, and the resulting
    // clause text is stored in GeneratedDdl.
    if (state.Options.GetAppName() is AppName.LoaderUtility or AppName.TableStats)
      // Initialize engine specific code
      GeneratedDdl = BuildTableDdl(state.Target, lookup.SourceTable);
  }

  /// <summary>
  /// Process Table level replication data
  /// </summary>
  private void ProcessConvertedColumns(ref ReplicationState state, ref TableLookupState lookup, ref ColumnProcessingState columnState) {
    // Reserved column names seed the list so generated names avoid them, and each accepted target
    // name is added afterwards.
    List<string> usedNames = state.Target.ReservedColumnNames.ToList();

    // Captured before the list is cleared. An empty set means no earlier selection, so every
    // source column is selected.
    ImmutableHashSet<string> selectedNames = GetSelectedColumnNames().ToImmutableHashSet();

    // prepare casting support
    DataTypeMapper mapper = new(state.Source.Engine, state.Target.Engine, state.Settings.GetHostName());
    // A target-to-target mapper re-maps types after a Unicode conversion has changed them.
    DataTypeMapper targetMapper = new(state.Target.Engine, state.Target.Engine, state.Settings.GetHostName());

    // Default Functions mapping between engine platforms
    CaseInsensitiveMap defaults = new(state.Settings.GetUserName());

    // Get dictionary of names to remap
    Dictionary<string, string> renames = Meta.Helper.ToInvariantDictionary(state.Settings.GetLogName(), false);

    // User-defined columns are set aside and re-added after the source columns. The previous
    // target names are queued for extended mode, which consumes them in source-column order.
    ColumnDefinition[] addedColumns = columnMappings.Where(static column => column.IsUserDefined()).ToArray();
    Queue<string> targetNames = new(columnMappings.Where(static column => !column.IsUserDefined()).Select(static column => column.GetDataType()));

    ClearColumnMappings();

    // Position counts only non-null source columns and feeds AdjustColumnName.
    int position = 0;
    // When the target keeps content in external storage, binary columns are replaced by reference
    // columns below.
    // Unset, 006's default, means no external storage was chosen, as None does.
    bool storesExternally = state.Target.Info.StorageExternalConnInfo.StorageType is not (Meta.StorageType.Unset or Meta.StorageType.None);
    IExportDatabase exportDatabase = state.Source as IExportDatabase;
    bool shouldExport = exportDatabase?.ShouldExport ?? false;
    foreach (TableColumn sourceColumn in lookup.SourceTable.Columns) {
      if (CheckColumnExists(sourceColumn, null, ResourceStrings.GetString(-1948780304))) {
        try {
          position++;

          string columnName = sourceColumn.Name;

          // Selection keeps earlier choices. With case-insensitive unique source names, a
          // case-insensitive match also counts.
          bool isSelected = selectedNames.Count == 0 || selectedNames.Contains(columnName) ||
            state.Source.NameComparisonMode == IdentifierComparisonMode.AlwaysInsensitive && columnName.EqualsAnySimple(selectedNames);

          ColumnDefinition newColumn = new(columnName);
          newColumn.SetColumnKind(CustomizedColumnType.Mapped);
          newColumn.SetIsNullable(isSelected);
          newColumn.SourceColumn2 = sourceColumn;
          ColumnDefinition column = newColumn;
          AddColumnMapping(column);

          TableColumn targetColumn = null;

          string targetName;
          if (state.Options.GetIsExtended()) {
            // Extended mode reuses the earlier target names in order. An exhausted queue throws
            // InvalidOperationException, and the column is logged as failed.
            targetName = targetNames.Dequeue();
          }
          else {
            targetName = sourceColumn.Name;

            // engines that dont allow specific naming convention need the target column names changed
            if (shouldExport)
              targetName = exportDatabase.SanitizeExportColumnName(targetName);

            // Configured renames apply first. An existing target is then searched with that name,
            // while columns of a new table may receive a generated prefixed name.
            targetName = Meta.Helper.RemapName(targetName, renames);
            if (columnState.TargetExists) {
              if (targetColumn == null)
                targetColumn = FindTargetColumn(columnState.TargetTable, targetName);
            }
            else {
              targetName = AdjustColumnName(column.GetColumnName(), targetName, position, false, ref state);
            }

            targetName = state.Target.Sanitized(targetName, -1, MetadataObjectType.Column);
            targetName = state.Target.ApplyCasing(targetName, state.Source.IsCaseSensitiveIdentifier(targetName), state.Settings.GetCasingMode());

            // Only new tables deduplicate names, shortening them to the engine's identifier limit;
            // columns of an existing table keep their real names.
            if (!columnState.TargetExists)
              targetName = Meta.Deduplicator.StringDeduplicator.Process(targetName, usedNames, state.Target.Engine.MaxIdentifierLength);
          }

          if (columnState.TargetExists) {
            #region validated table

            // find only by name
            if (targetColumn == null)
              targetColumn = FindTargetColumn(columnState.TargetTable, targetName);

            // "prepend" names if necessary
            if (targetColumn == null) {
              // A second lookup tries the forced prefixed form of the name.
              string prefixedName = AdjustColumnName(column.GetColumnName(), targetName, position, true, ref state);
              targetColumn = FindTargetColumn(columnState.TargetTable, prefixedName);
            }

            column.TargetColumn2 = targetColumn;
            // Binding copies the target column's details into the mapping, and the name added to
            // usedNames comes from that copy.
            column.CopyFromTargetColumn();

            usedNames.Add(column.GetDataType());

            // Computed columns are deselected. The target's flag decides when a target column was
            // found, and the source's flag otherwise.
            if (targetColumn == null ? sourceColumn.IsComputed : targetColumn.IsComputed)
              column.SetIsNullable(false);

            #endregion
          }
          else {
            column.SetDataType(targetName);
            usedNames.Add(column.GetDataType());

            // create new target column from the mapped name
            column.TargetColumn2 = Creator.NewColumn(state.Target.Engine, column.GetDataType());

            #region content

            // Build NOT NULL based on table/columns options
            column.SetNotNull(ResolveNotNull(sourceColumn, state.Settings.GetNullability()));

            column.TargetColumn2.NotNull = column.GetNotNull();

            // Only one incrementing column on engines that allow a single identity
            column.SetIncrementing(!columnState.IdentityAssigned && ResolveIncrementing(sourceColumn, state.Settings.GetCreateTables()));

            // Only the first incrementing column keeps identity on SQL Server-family and Delta
            // Lake targets, because only they set IdentityAssigned; other engines keep every
            // incrementing column. Example: two identity columns on SQL Server give identity to
            // the first only.
            column.TargetColumn2.Incrementing = column.GetIncrementing();
            columnState.IdentityAssigned = columnState.IdentityAssigned | (
               (state.Target.Engine.Type.IsSqlServerEngine() ||
               state.Target.Engine.Type == EngineType.Databricks) &&
               column.GetIncrementing());

            column.TargetColumn2.IncrementingSeed = sourceColumn.IncrementingSeed;
            column.TargetColumn2.IncrementingSequence = sourceColumn.IncrementingSequence;
            column.TargetColumn2.Comment = sourceColumn.Comment;

            column.SetComment(sourceColumn.Comment);

            column.TargetColumn2.CharacterSet = sourceColumn.CharacterSet;
            column.TargetColumn2.CaseSpecific = sourceColumn.CaseSpecific;

            column.SetCaseSpecific(sourceColumn.CaseSpecific);
            column.SetCharacterSet(sourceColumn.CharacterSet);

            if (GetUseComputeExpressions()) {
              column.TargetColumn2.IsComputed = sourceColumn.IsComputed;
              column.TargetColumn2.ComputeExpression = sourceColumn.ComputeExpression;

              column.SetComputeExpression(sourceColumn.ComputeExpression);
              column.TargetColumn2.IsPersisted = sourceColumn.IsPersisted;

              column.SetIsPersisted(sourceColumn.IsPersisted);
            }

            if (GetUseUserDataTypes()) {
              QualifiedName userTypeName = sourceColumn.DataType.UserTypeName;
              // A user type in the source default schema moves to the target default schema; other
              // schemas are kept.
              if (userTypeName is not null && userTypeName.Parent.EqualsSimple(state.Source.DefaultSchema))
                userTypeName = userTypeName.WithParent(state.Target.DefaultSchema);

              column.TargetColumn2.DataType.UserTypeName = userTypeName;
              column.SetUserTypeName(userTypeName);
            }

            #endregion

            // An invalid source type skips type mapping, and the mapping stays in the list without
            // a mapped type.
            if (!ValidateColumnType(sourceColumn, ResourceStrings.GetString(-1948780304)))
              continue;

            #region update column data

            ColumnDataType dataType = sourceColumn.DataType.Clone();
            ColumnType? finalType = column.SourceColumn2.EventualFinalType;
            if (shouldExport)
              dataType = exportDatabase.SanitizeExportColumnDataType(dataType, false);
            // With external storage, binary and blob columns become NVARCHAR(256) reference
            // columns sanitized for the target engine instead of being type-mapped.
            if (storesExternally && dataType.ColumnType.IsBinaryOrBlob()) {
              // Store a reference to the externally stored content
              dataType.ColumnType = ColumnType.NVARCHAR;
              dataType.Precision = 256;
              dataType = state.Target.Engine.SanitizedDataType(dataType, DatabaseAttributes.New(state.Target, state.Source.Engine.Type, finalType));
            }
            else {
              // resolve the system type of a user data type
              if (dataType.ColumnType == ColumnType.UserDefinedType && !GetUseUserDataTypes()) {
                UserDataType userType = state.Source.UserDataTypes.FirstOrDefault(type => type.Name == dataType.UserTypeName);
                if (userType != null) {
                  dataType.ColumnType = userType.SystemType;
                  dataType.Precision = userType.Precision;
                  dataType.Scale = userType.Scale;
                }
              }

              // Replication between database engines
              dataType = mapper.GetTargetDataType(dataType, state.Target, finalType);

              // A Unicode source going to a non-Unicode target keeps national character types.
              // Text types are then re-mapped through the target-to-target mapper.
              if (state.Source.IsUnicode && !state.Target.IsUnicode) {
                dataType.ColumnType = ToUnicodeType(state.Source, dataType.ColumnType);
                if (dataType.ColumnType.IsText())
                  dataType = targetMapper.GetTargetDataType(dataType, state.Target, finalType);
              }

              // Special support for handling arrays
              if (dataType.ColumnType == ColumnType.ARRAY) {
                // Array element types start from the source element type and go through the same
                // mapping and Unicode step. Only the resulting type name is stored.
                ColumnDataType elementType = sourceColumn.DataType.ArrayElementType.Clone();

                elementType = mapper.GetTargetDataType(elementType, state.Target, finalType);

                if (state.Source.IsUnicode && !state.Target.IsUnicode) {
                  elementType.ColumnType = ToUnicodeType(state.Source, elementType.ColumnType);
                  if (elementType.ColumnType.IsText())
                    elementType = targetMapper.GetTargetDataType(elementType, state.Target, finalType);
                }

                column.ElementType = elementType.TypeName;
              }
            }

            // The mapped type is written to the target column and to the mapping's type name,
            // precision and scale.
            column.TargetColumn2.DataType = dataType;

            column.SetTypeName(dataType.TypeName);
            column.SetPrecision(dataType.Precision);
            column.SetScale(dataType.Scale);

            // Defaults are carried over only for non-incrementing columns. They also need
            // GetIdentityInsert to be set and the source column to have a default.
            if (!column.GetIncrementing()) {
              // Create default on target from the source column default.
              if (state.Settings.GetIdentityInsert() && sourceColumn.Default != null) {
                column.TargetColumn2.Default = (IDefaultValue)state.Target.Engine.ParseDefaultValue(sourceColumn.Default.LiteralString, column.TargetColumn2.DataType.ColumnType);

                // Check if the default value is known on the target
                bool resolved = defaults.TryResolve(sourceColumn.Default.LiteralString, out string defaultValue);
                // A default the map does not know is retried with the target engine's own
                // rendering. A resolved default is then marked on the target as an engine value.
                if (!resolved) {
                  string engineDefault = state.Target.Engine.DefaultValueString(sourceColumn.Default, dataType.ColumnType);
                  resolved = defaults.TryResolve(engineDefault, out defaultValue);
                }

                column.DefaultValue = defaultValue;
                if (resolved && column.TargetColumn2.Default != null)
                  column.TargetColumn2.Default.Type = DefaultValueType.LiteralString;
              }

              // Workaround for MySQL sometimes requiring a length specification
              if (column.TargetColumn2.Default is not { Type: DefaultValueType.LiteralString } && state.Target.Engine.Type.IsMySqlEngine() &&
                state.Target.VersionAtLeast(ResourceStrings.GetString(-1948779272)) && column.DefaultValue.HasContent() &&
                dataType.ColumnType == ColumnType.GUID && column.GetPrecision() > 0)
                column.DefaultValue += $"{ResourceStrings.GetString(-1948807403)}{column.GetPrecision()}{ResourceStrings.GetString(-1948807411)}";
            }

            // Runs after type mapping because it reads and changes the mapped target type.
            if (column.TargetColumn2?.Incrementing == true)
              AdjustIncrementingType(ref column, state.Target.Engine);

            #endregion
          }
        }
        catch (Exception ex) {
          // Failures are logged per column and the loop continues; a column already added stays in
          // the list.
          Util.Helper.DebugLog($"{ResourceStrings.GetString(-1948795149)}{lookup.SourceTable?.Name}{ResourceStrings.GetString(-1948779278)}{sourceColumn?.Name}{ResourceStrings.GetString(-1948779364)}", ex, null, ResourceStrings.GetString(-1948780304));
        }
      }
    }

    // find & validate added columns
    foreach (ColumnDefinition added in addedColumns) {
      // Added columns are re-appended even when their initialization fails, so re-processing never
      // loses user-defined columns.
      AddColumnMapping(added);
      try {
        InitializeUserDefinedColumn(added, state.Target);
      }
      catch (Exception ex) {
        Util.Helper.DebugLog($"{ResourceStrings.GetString(-1948795149)}{lookup.SourceTable?.Name}{ResourceStrings.GetString(-1948779376)}{added.GetColumnName()}{ResourceStrings.GetString(-1948805368)}", ex, null, ResourceStrings.GetString(-1948780304));
      }
    }
  }

  /// <summary>
  /// Process manually mapped columns
  /// </summary>
  private void ProcessMappedColumns(ref ReplicationState state, ref TableLookupState lookup, ref ColumnProcessingState columnState) {
    // Works on the stored mappings in place instead of rebuilding them from the source table, so
    // hand-set names, types and selection survive.
    List<string> usedNames = state.Target.ReservedColumnNames.ToList();

    string targetName;
    int position = 0;
    foreach (ColumnDefinition column in GetColumnMappings()) {
      try {
        position++;

        // validate user defined columns
        if (column.IsUserDefined()) {
          // User-defined columns only need their target column rebuilt.
          InitializeUserDefinedColumn(column, state.Target);
          continue;
        }

        TableColumn sourceColumn = lookup.SourceTable.FindColumn(column.GetColumnName());
        column.SourceColumn2 = sourceColumn;

        // Mappings whose source column has disappeared are logged and skipped but stay in the
        // list.
        if (!CheckColumnExists(sourceColumn, column.GetColumnName(), ResourceStrings.GetString(-1948780304))) {
          continue;
        }

        if (columnState.TargetExists) {
          // An existing table uses the stored target name. When none is stored, a name is derived
          // by renaming, sanitizing, casing and deduplicating.
          targetName = column.GetDataType();
          // just in case no known output name is mapped
          if (targetName.IsNullOrWhiteSpace()) {
            Dictionary<string, string> renames = Meta.Helper.ToInvariantDictionary(state.Settings.GetLogName(), false);

            targetName = Meta.Helper.RemapName(sourceColumn.Name, renames);
            targetName = state.Target.Sanitized(targetName);
            targetName = state.Target.ApplyCasing(targetName, state.Source.IsCaseSensitiveIdentifier(targetName), state.Settings.GetCasingMode());
            targetName = Meta.Deduplicator.StringDeduplicator.Process(targetName, usedNames, state.Target.Engine.MaxIdentifierLength);
          }

          TableColumn targetColumn = FindExistingColumn(columnState.TargetTable, targetName, ResourceStrings.GetString(-1948780304));

          column.TargetColumn2 = targetColumn;
          // The stored target name becomes the found column's real name, or null when no column
          // matched.
          column.SetDataType(targetColumn?.Name);
        }
        else {
          // New tables may get a generated prefixed name, then a deduplicated one, and the target
          // column is renamed to match.
          column.SetDataType(AdjustColumnName(column.GetColumnName(), column.GetDataType(), position, false, ref state));
          column.TargetColumn2 = Creator.NewColumn(state.Target.Engine, column.GetDataType());

          column.SetDataType(Meta.Deduplicator.StringDeduplicator.Process(column.TargetColumn2.Name, usedNames, state.Target.Engine.MaxIdentifierLength));

          column.TargetColumn2.Name = column.GetDataType();
          column.TargetColumn2.NotNull = column.GetNotNull();
          // As in the conversion path, only SQL Server-family and Delta Lake targets limit
          // identity to the first incrementing column. The limit applies to the target column
          // only; the mapping's own flag is left as stored.
          column.TargetColumn2.Incrementing = !columnState.IdentityAssigned && column.GetIncrementing();
          columnState.IdentityAssigned = columnState.IdentityAssigned | (
            (state.Target.Engine.Type.IsSqlServerEngine() ||
            state.Target.Engine.Type == EngineType.Databricks) &&
            column.GetIncrementing());

          column.TargetColumn2.ParseTypeName(column.GetTypeName());

          if (column.TargetColumn2.DataType.ColumnType == ColumnType.ARRAY) {
            // Set up array element base type
            ColumnDataTypeDef elementType = new ColumnDataType(state.Target.Engine.Type).FindDefinition(column.ElementType);
            column.ElementType = elementType?.Name;
          }

          column.TargetColumn2.DataType.Precision = column.GetPrecision();
          column.TargetColumn2.DataType.Scale = column.GetScale();
          column.TargetColumn2.Comment = column.GetComment();

          column.TargetColumn2.Default = (IDefaultValue)state.Target.Engine.ParseDefaultValue(column.DefaultValue, column.TargetColumn2.DataType.ColumnType);

          if (column.TargetColumn2.Default.Type == DefaultValueType.LiteralString)
            column.TargetColumn2.Default.Type = DefaultValueType.LiteralString;

          if (GetUseComputeExpressions()) {
            column.TargetColumn2.IsComputed = sourceColumn.IsComputed;
            column.TargetColumn2.ComputeExpression = sourceColumn.ComputeExpression;
            column.SetComputeExpression(sourceColumn.ComputeExpression);
            column.TargetColumn2.IsPersisted = sourceColumn.IsPersisted;
            column.SetIsPersisted(sourceColumn.IsPersisted);
          }

          if (GetUseUserDataTypes()) {
            column.TargetColumn2.DataType.UserTypeName = sourceColumn.DataType.UserTypeName;
            column.SetUserTypeName(sourceColumn.DataType.UserTypeName);
          }
        }

        // Each processed target name is reserved for later deduplication.
        usedNames.Add(column.GetDataType());
      }
      catch (Exception ex) {
        Util.Helper.DebugLog($"{ResourceStrings.GetString(-1948779329)}{column.GetColumnName()}{ResourceStrings.GetString(-1948779548)}{lookup.SourceTable.Name}{ResourceStrings.GetString(-1948809089)}", ex, null, ResourceStrings.GetString(-1948780304));
      }
    }
  }

  private void ProcessReplication(ref ReplicationState state, ref TableLookupState lookup) {
    // Replication only binds to existing tables. Tables not mapped by hand resolve their name with
    // findExisting set and take the found table's name, or null.
    ResolveKeys(lookup.SourceTable);

    TableCreationState tableState;

    if (!IsManuallyMapped()) {
      SetTargetName(ResolveQualifiedName(GetSourceName(), state.Source, state.Target, state.Settings, true));
      tableState.TargetTable = state.Target.FindTableExisting(GetTargetName(), GetSourceName().Parent);

      SetTargetName(tableState.TargetTable?.Name);

      ProcessReplicatedColumns(ref state, ref lookup, ref tableState);
    }
    else {
      tableState.TargetTable = state.Target.FindTable(GetTargetName());

      ProcessMappedReplicatedColumns(ref state, ref lookup, ref tableState);
    }

    // Status is Partial when a target table was found and NotCreated otherwise.
    GetProgressCounters().SetStatus(tableState.TargetTable != null ? TableCreationStatus.Partial : TableCreationStatus.NotCreated);
  }

  /// <summary>
  /// Process Table level replication data
  /// </summary>
  private void ProcessReplicatedColumns(ref ReplicationState state, ref TableLookupState lookup, ref TableCreationState tableState) {
    List<string> usedNames = state.Target.ReservedColumnNames.ToList();

    ImmutableHashSet<string> selectedNames = GetSelectedColumnNames().ToImmutableHashSet();

    ClearColumnMappings();
    int position = 0;
    foreach (TableColumn sourceColumn in lookup.SourceTable.Columns) {
      // Unlike the conversion path, position counts every source column, null entries included.
      position++;
      if (CheckColumnExists(sourceColumn, null, ResourceStrings.GetString(-1948780304))) {
        try {
          string columnName = sourceColumn.Name;
          // Comparison key columns are always selected so they stay available to the comparison.
          // Case-insensitive matching applies when source names are case-insensitive and unique.
          bool isSelected = selectedNames.Count == 0 || selectedNames.Contains(columnName) || GetSourceComparisonKey().Contains(columnName) ||
            (state.Source.NameComparisonMode == IdentifierComparisonMode.AlwaysInsensitive) &&
            ((columnName.EqualsAnySimple(selectedNames) || columnName.EqualsAnySimple(GetSourceComparisonKey())));

          ColumnDefinition newColumn = new(columnName);
          newColumn.SetColumnKind(CustomizedColumnType.Mapped);
          newColumn.SetIsNullable(isSelected);
          newColumn.SourceColumn2 = sourceColumn;
          ColumnDefinition column = newColumn;
          AddColumnMapping(column);
          string targetName = state.Target.Sanitized(sourceColumn.Name);
          targetName = state.Target.ApplyCasing(targetName, state.Source.IsCaseSensitiveIdentifier(targetName), state.Settings.GetCasingMode());
          // Deduplication runs against the names already used. The prefixed form is tried when the
          // plain name is not found.
          targetName = Meta.Deduplicator.StringDeduplicator.Process(targetName, usedNames, state.Target.Engine.MaxIdentifierLength);

          TableColumn? targetColumn = FindTargetColumn(tableState.TargetTable, targetName);

          // retry with the prefixed name
          if (targetColumn == null) {
            string prefixedName = AdjustColumnName(column.GetColumnName(), targetName, position, true, ref state);
            targetColumn = FindTargetColumn(tableState.TargetTable, prefixedName);
          }

          // Update column data
          column.TargetColumn2 = targetColumn;

          column.CopyFromTargetColumn();

          usedNames.Add(column.GetDataType());

          // Computed target columns are deselected, and a missing target column leaves the
          // selection as it was.
          if (targetColumn?.IsComputed == true)
            column.SetIsNullable(false);
        }
        #region problem
        catch (Exception ex) {
          Util.Helper.DebugLog($"{ResourceStrings.GetString(-1948779329)}{sourceColumn.Name}{ResourceStrings.GetString(-1948779548)}{lookup.SourceTable.Name}{ResourceStrings.GetString(-1948809089)}", ex, null, ResourceStrings.GetString(-1948780304));
        }
        #endregion
      }
    }
  }

  private void ProcessMappedReplicatedColumns(ref ReplicationState state, ref TableLookupState lookup, ref TableCreationState tableState) {
    foreach (ColumnDefinition column in GetColumnMappings()) {
      // skip user defined columns
      if (column.IsUserDefined() || !CheckColumnExists(column, null, ResourceStrings.GetString(-1948780304)))
        continue;
      try {
        // Comparison key columns are forced into the selection, and other selections are kept.
        column.SetIsNullable(column.IsNullable() || GetSourceComparisonKey().Contains(column.GetColumnName()));
        TableColumn sourceColumn = lookup.SourceTable.FindColumn(column.GetColumnName());
        column.SourceColumn2 = sourceColumn;

        // use the target name eventually?
        string targetName = column.GetDataType().HasContent() ? column.GetDataType() : column.GetColumnName();
        // The stored target name is used, or the source name when none is stored.
        // FindExistingColumn logs a miss.
        TableColumn targetColumn = FindExistingColumn(tableState.TargetTable, targetName, ResourceStrings.GetString(-1948780304));

        column.TargetColumn2 = targetColumn;

        column.CopyFromTargetColumn();

        // The validation result is not used; the call only logs an invalid type.
        ValidateColumnType(sourceColumn, ResourceStrings.GetString(-1948780304));
      }
      catch (Exception ex) {
        Util.Helper.DebugLog($"{ResourceStrings.GetString(-1948779329)}{column.GetColumnName()}{ResourceStrings.GetString(-1948779548)}{lookup.SourceTable.Name}{ResourceStrings.GetString(-1948809089)}", ex, null, ResourceStrings.GetString(-1948780304));
      }
    }
  }

  /// <summary>
  /// Adjust column name for a given pattern and increment
  /// </summary>
  private string AdjustColumnName(string columnName, string targetName, int position, bool force, ref ReplicationState state) {
    // Without force, names change only when the execution options enable it.
    if (!force && !state.Options.GetIsEnabled())
      return targetName;

    // Generate deterministic pseudo-random sequence from the table name and column name 
    double percentage = new Random((GetSourceName().Name + columnName).GetHashCodeStable()).NextDouble();
    // The draw is seeded from a stable hash of table and column name, so the same column always
    // gets the same decision. A name is wrapped when forced, or when the draw is at most 0.3 and
    // the name is not already wrapped for that position. The separator is a substring
    // NormalizeName strips. Example: at position 3 the result is prefix, name, separator, 3.
    return force || percentage <= 0.3 &&
      !(targetName.StartsWithSimple(ResourceStrings.GetString(-1948779360)) && targetName.EndsWithSimple($"{ResourceStrings.GetString(-1948797376)}{position}"))
      ? $"{ResourceStrings.GetString(-1948779360)}{targetName}{ResourceStrings.GetString(-1948797376)}{position}"
      : targetName;
  }

  /// <summary>
  /// Matches the exact source name among selected columns only, so unselected columns give null.
  /// </summary>
  private ColumnDefinition? FindSelectedColumn(string name) => GetSelectedColumns().FirstOrDefault(column => column.GetColumnName() == name);

  #endregion

  private struct ReplicationState {
    public ReplicationSettings Settings;
    public IDatabase Source;
    public IDatabase Target;
    public ExecutionOptions Options;
  }

  private struct TableLookupState {
    public Table SourceTable;
  }

  /// <summary>
  /// Shared across one table's column loop: whether the target exists, the bound table, and whether
  /// an identity column has been assigned.
  /// </summary>
  private struct ColumnProcessingState {
    public bool TargetExists;
    public Table TargetTable;
    public bool IdentityAssigned;
  }

  /// <summary>
  /// Has the same simple name as global::TableCreationState; inside this class the nested struct
  /// takes precedence.
  /// </summary>
  private struct TableCreationState {
    public Table TargetTable;
  }

  /// <summary>
  /// Keys for infoNotes, with display text given by the Description attributes.
  /// </summary>
  public enum InfoType {
    [Description("Distribution")]
    Distribution = 0,
    [Description("Table indexing")]
    TableIndexing = 1,
  }
}
