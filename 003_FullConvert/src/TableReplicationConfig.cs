/*
 * One table of a replication project and how it is carried to the target: its source name and
 * target name, whether it is selected or mapped by hand, how the target table is created and
 * loaded, its columns (CustomizedColumn), indexes, comparison key, where clauses, slicing and
 * cut-off settings, and the figures the last run left on it (Status, source and target stats).
 * ReplicationProject3 saves it as a TableReplicationDefinition record and LoadFromDefinition reads that record back.
 */
#nullable disable

using System;
using System.Collections.Generic;
using System.Linq;

using Meta;
using Meta.FileStorage;
using Meta.Loader;
using Meta.Model;

using ReplicationEngine;
using ReplicationEngine.Options;

using Util;
using Util.Extensions;

public sealed partial class TableReplicationConfig
{
    private readonly List<CustomizedColumn> columns = [];
    private readonly List<IndexDefinition3> indexes = [];
    private readonly List<ColumnMapping> constraints = [];
    private int retryCount;
    private bool isSelected;
    private string[] comparisonKey = [];
    private TableStatistics tableOptions = new();
    private TableStats sourceStats = new();
    private TableStats targetStats = new();
    private DataValidation dataValidation;
    private TableIndexing tableIndexing;
    private bool useComputeExpressions;
    private bool partitioningSourceOnly;
    private string[] partitioningWhereExpressions = [];
    private int sliceCount;
    private bool useCustomIngestionCode;
    private StorageTemperature storageTemperature;
    private string tableComment;
    private string mergedSourceWhere;
    private string mergedTargetWhere;

    public TableReplicationConfig(ReplicationProjectType type, QualifiedName name)
    {
        Type = type;
        Name = name;
        TargetName = name;
    }

    public ReplicationProjectType Type { get; }

    public QualifiedName Name { get; set; }

    public QualifiedName TargetName { get; set; }

    /// <summary>Where the table was created, and the result of its last transfer.</summary>
    public CreationState Status { get; } = new();

    public bool ManuallyMapped { get; set; }

    public TableCreation TableCreation { get; set; }

    public LoadMode LoadMode { get; set; }

    public DataCopying DataCopying { get; set; } = DataCopying.Everything;

    public bool CreateIndexes { get; set; } = true;

    public bool CreateForeignKeys { get; set; } = true;

    public bool UsingCustomComparisonKey { get; set; }

    public string SourceWhereClause { get; set; }

    /// <summary>The source clause a run reads with before the cut-off narrows it (set by the planner).</summary>
    public string ActiveWhereClause { get; set; }

    public string TargetWhereClause { get; set; }

    public string CustomTableOptions { get; set; }

    public string DistributionDdl { get; set; }

    public string VersioningColumnName { get; set; }

    public string SliceColumn { get; set; }

    public string IngestionCodeCustom { get; set; }

    public string CutOffColumnName { get; set; }

    public string CutOffWarmValue { get; set; }

    public string CutOffHotValue { get; set; }

    /// <summary>
    /// Columns kept aside (from a loaded project or the mapping screen) that replace the table's
    /// columns when the run is prepared.
    /// </summary>
    public CustomizedColumn[] ColumnArray { get; set; }

    /// <summary>The index of the table in the run; work items report under it.</summary>
    public int GetRetryCount() => retryCount;

    public void SetRetryCount(int value) => retryCount = value;

    public bool GetIsSelected() => isSelected;

    public void SetIsSelected(bool value) => isSelected = value;

    /// <summary>Row and byte counts of the source table, and how many rows this run takes.</summary>
    public TableStatistics GetTableOptions() => tableOptions;

    public TableStats GetSourceStats() => sourceStats;

    public void SetSourceStats(TableStats value) => sourceStats = value;

    public TableStats GetTargetStats() => targetStats;

    public void SetTargetStats(TableStats value) => targetStats = value;

    public DataValidation GetDataValidation() => dataValidation;

    public void SetDataValidation(DataValidation value) => dataValidation = value;

    public TableIndexing GetTableIndexing() => tableIndexing;

    public void SetTableIndexing(TableIndexing value) => tableIndexing = value;

    public bool GetUseComputeExpressions() => useComputeExpressions;

    public void SetUseComputeExpressions(bool value) => useComputeExpressions = value;

    public bool GetUseCustomIngestionCode() => useCustomIngestionCode;

    public void SetUseCustomIngestionCode(bool value) => useCustomIngestionCode = value;

    public StorageTemperature GetStorageTemperature() => storageTemperature;

    public void SetStorageTemperature(StorageTemperature value) => storageTemperature = value;

    public string GetTableComment() => tableComment;

    public void SetTableComment(string value) => tableComment = value;

    #region Comparison key

    public string[] GetComparisonKey() => comparisonKey;

    /// <summary>A null key is kept as an empty one.</summary>
    public void SetComparisonKey(string[] value) => comparisonKey = value ?? [];

    #endregion

    #region Columns

    public CustomizedColumn[] GetColumns() => columns.ToArray();

    public void AddColumn(CustomizedColumn column) => columns.Add(column);

    public void ClearColumns() => columns.Clear();

    public CustomizedColumn[] GetSelectedColumns() => columns.Where(static c => c.Selected).ToArray();

    /// <summary>Selected columns that stand on a source column (user-defined ones do not).</summary>
    public CustomizedColumn[] GetActiveColumns() => columns.Where(static c => c.Selected && c.OriginalColumn != null).ToArray();

    public IEnumerable<string> GetSelectedColumnNames() => GetSelectedColumns().Select(static c => c.Name);

    public CustomizedColumn FindColumnByName(string name) =>
        columns.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));

    public CustomizedColumn FindColumnByTargetName(string name) =>
        columns.FirstOrDefault(c => string.Equals(c.TargetName, name, StringComparison.OrdinalIgnoreCase));

    public TableColumn[] GetSourceColumnsOfSelected() => GetActiveColumns().Select(static c => c.SourceColumn).Where(static c => c != null).ToArray();

    public TableColumn[] GetSourceTableColumns() => GetSourceColumnsOfSelected();

    /// <summary>The target columns of the selected columns that are mapped to the target.</summary>
    public TableColumn[] GetTargetTableColumns() => GetSelectedColumns().Select(static c => c.TargetColumn).Where(static c => c != null).ToArray();

    public bool HasColumns() => columns.Count > 0;

    public IEnumerable<ColumnDataType> GetTargetDataTypes() => GetTargetTableColumns().Select(static c => c.DataType);

    public string GetResolvedSourceName() => Name?.ToString();

    public string GetResolvedTargetName() => TargetName?.ToString();

    /// <summary>Without a key of the user's own, the source table's primary or unique key compares the rows.</summary>
    public void ResolveComparisonKeys(Table sourceTable)
    {
        if (!UsingCustomComparisonKey && sourceTable is not null)
        {
            SetComparisonKey(sourceTable.GetColumnsInFirstPrimaryOrUniqueKeyOrIncrementing());
        }
    }

    /// <summary>The versioning column's source and target pair, or null without one.</summary>
    public LoaderColumnMapping VersioningColumn
    {
        get
        {
            var column = VersioningColumnName.HasContent() ? FindColumnByName(VersioningColumnName) : null;
            return column?.SourceColumn == null ? null : new LoaderColumnMapping(new LoaderColumnInfo(column.SourceColumn), new LoaderColumnInfo(column.OriginalColumn ?? column.SourceColumn));
        }
    }

    #endregion

    #region Indexes

    public IndexDefinition3[] GetIndexes() => indexes.ToArray();

    public void AddIndex(IndexDefinition3 index) => indexes.Add(index);

    public void ClearIndexes() => indexes.Clear();

    #endregion

    #region Foreign keys

    public ColumnMapping[] GetConstraints() => constraints.ToArray();

    public void AddConstraint(ColumnMapping constraint) => constraints.Add(constraint);

    public void ClearConstraints() => constraints.Clear();

    public bool HasSelfReferencingConstraint() => constraints.Any(static c => c.IsSelfReferencing);

    #endregion

    #region Slices, partitions and cut-off

    public int GetSliceCount() => sliceCount;

    /// <summary>The column the table is sliced by: the one set by the user, else its first key column.</summary>
    public string ResolveSliceColumn(Table table) =>
        SliceColumn.HasContent() ? SliceColumn : table?.GetColumnsInFirstPrimaryOrUniqueKeyOrIncrementing().FirstOrDefault();

    public void SetSliceCount(int value) => sliceCount = Math.Max(value, 0);

    /// <summary>A table read in more than one slice is sliced by its source.</summary>
    public bool GetIsSlicedBySource() => GetSliceCount() > 1;

    public bool GetPartitioningSourceOnly() => partitioningSourceOnly;

    public void SetPartitioningSourceOnly(bool value) => partitioningSourceOnly = value;

    public string[] GetPartitioningWhereExpressions() => partitioningWhereExpressions;

    public void SetPartitioningWhereExpressions(string[] value) => partitioningWhereExpressions = value ?? [];

    /// <summary>One pass when no partition expressions are set.</summary>
    public int GetPartitionCount() => Math.Max(1, GetPartitioningWhereExpressions().Length);

    public bool HasCutOffHotRange() => CutOffColumnName.HasContent() && CutOffHotValue.HasContent();

    public bool HasCutOffWarmRange() => CutOffColumnName.HasContent() && CutOffWarmValue.HasContent();

    /// <summary>
    /// The source condition of the hot cut-off range, set by the run that expands the cut-off
    /// column and value for the source engine.
    /// </summary>
    public string PartitionSourceWhere { get; set; }

    /// <summary>The target condition of the cut-off range, set with PartitionSourceWhere.</summary>
    public string PartitionTargetWhere { get; set; }

    /// <summary>
    /// The source where clause, narrowed to the hot range when a cut-off is set, until a run
    /// narrows it further (ReplicationRunner.ApplyWhereClauses).
    /// </summary>
    public string MergedSourceWhere
    {
        get => mergedSourceWhere ?? Database.CombineWhere(SourceWhereClause, PartitionSourceWhere);
        set => mergedSourceWhere = value;
    }

    public string MergedTargetWhere
    {
        get => mergedTargetWhere ?? Database.CombineWhere(TargetWhereClause, PartitionSourceWhere);
        set => mergedTargetWhere = value;
    }

    #endregion

    /// <summary>
    /// Takes every setting of a saved table (ReplicationProject3.ToDefinition writes the same fields);
    /// the saved columns become the table's columns.
    /// </summary>
    public void LoadFromDefinition(TableReplicationDefinition definition)
    {
        Name = definition.Name;
        TargetName = definition.TargetName ?? definition.Name;
        tableOptions = definition.SourceTableData ?? new TableStatistics();
        isSelected = definition.IsSelected;
        UsingCustomComparisonKey = definition.UsingCustomComparisonKey;
        SetComparisonKey(definition.SourceComparisonKey);
        ManuallyMapped = definition.IsManuallyMapped;
        TableCreation = definition.TableCreation;
        LoadMode = definition.LoadMode;
        tableIndexing = definition.TableIndexing;
        DataCopying = definition.Copying;
        CreateIndexes = definition.CreateIndexes;
        CreateForeignKeys = definition.CreateForeignKeys;
        useComputeExpressions = definition.UseComputeExpressions;
        CustomTableOptions = definition.CustomTableOptions;
        dataValidation = definition.DataValidation;
        sourceStats = definition.ComparisonStats ?? new TableStats();
        VersioningColumnName = definition.VersioningColumnName;
        partitioningSourceOnly = definition.PartitioningSourceOnly;
        SetPartitioningWhereExpressions(definition.PartitioningWhereExpressions);
        SourceWhereClause = definition.SourceWhereClause;
        TargetWhereClause = definition.TargetWhereClause;
        SetSliceCount(definition.SliceCount);
        SliceColumn = definition.SliceColumn;
        useCustomIngestionCode = definition.IngestionCodeUseCustom;
        IngestionCodeCustom = definition.IngestionCodeCustom;
        CutOffColumnName = definition.CutOff?.ColumnName;
        CutOffWarmValue = definition.CutOff?.WarmValue;
        CutOffHotValue = definition.CutOff?.HotValue;
        storageTemperature = definition.CutOff?.StorageTemperature ?? default;

        ClearColumns();
        foreach (var settings in definition.Columns ?? [])
        {
            AddColumn(new CustomizedColumn(settings.Name)
            {
                Selected = settings.IsSelected,
                Type = settings.IsUserDefined ? CustomizedColumnType.UserDefined : default,
                TargetName = settings.TargetName,
                TargetDataTypeName = settings.TargetDatatypeName,
                TargetArrayDataTypeName = settings.TargetArrayDataTypeName,
                TargetPrecision = settings.TargetPrecision,
                TargetScale = settings.TargetScale,
                TargetNotNull = settings.TargetNotNull,
                TargetDefault = settings.TargetDefault,
                TargetIncrementing = settings.TargetIncrementing
            });
        }

        ClearIndexes();
        indexes.AddRange(definition.Indexes ?? []);
        ClearConstraints();
        constraints.AddRange(definition.Constraints ?? []);
    }

    /// <summary>
    /// The error that keeps a selected table from being carried over, or null: it needs a target
    /// name and at least one selected column.
    /// </summary>
    public string ValidateTableSetup(EngineType targetEngine)
    {
        if (!QualifiedNameExtensions.HasContent(TargetName))
        {
            return $"Table {Name} has no target name for {targetEngine}.";
        }

        return columns.Count > 0 && GetSelectedColumns().Length == 0 ? $"Table {Name} has no selected column." : null;
    }

    /// <summary>
    /// A warning when a table of a replication or comparison project has no comparison key, or
    /// when a key column is not selected; null otherwise.
    /// </summary>
    public string ValidateComparisonKey()
    {
        if (!Type.HasReplication() && Type != ReplicationProjectType.DataComparison)
        {
            return null;
        }

        if (GetComparisonKey().Length == 0)
        {
            return $"Table {Name} has no comparison key: rows can't be matched.";
        }

        var missing = GetComparisonKey().Where(key => FindColumnByName(key) is not { Selected: true }).ToArray();
        return missing.Length == 0 ? null : $"Comparison key column(s) {string.Join(", ", missing)} of table {Name} are not selected.";
    }
}
