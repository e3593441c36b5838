/*
 * Carries data between conversion steps: a table's creation outcome, everything needed to load one
 * table's rows, the per-table replication plan, and a storage target. A TableLoadRequest matches
 * its selected column names against its column mappings by position, and its two index helpers
 * split those positions between them. TableReplicationPlan accepts alternate JSON names for two
 * options through write-only aliases and starts its collections empty. Most members are init-only,
 * but a few, such as ComparisonStats and StorageConnInfo, stay settable after construction.
 */
using System.Text.Json.Serialization;

public record TableStatusRecord(Meta.QualifiedName SourceName, ReplicationEngine.TableCreationStatus Status);
public record TableLoadRequest()
{
    public required Meta.QualifiedName  SourceName { get; init; }
    public required Meta.QualifiedName TargetName { get;init; }
    public required Meta.Loader.LoaderColumnMappingSet ColumnMappings {get;init;}
    public required string[] KeyColumns { get;init; }
    public required ReplicationEngine.Options.DataComparisonOptions ComparisonOptions { get; init; }
    public required string[] SelectedColumns {get;init;}
    public required string[] ExcludedColumns {get; init;}
    public required RecordStatistics Statistics {get; init;}
    public required string CustomComparisonKey{get;init;}
    public ReplicationRunner.CommandFilterType FilterType { get; init; }

    public Meta.LoadMode LoadMode { get; init; }
    public bool SkipIdentical{get;init;}
    public bool TruncateFirst{get;init;}

    public string SourceWhereClause { get; init; }
    public string TargetWhereClause { get; init; }

    /// <summary>
    /// Yields the positions of mappings whose source name appears in SelectedColumns, in mapping
    /// order rather than selection order. With mappings A, B, C and SelectedColumns [C, A] it gives
    /// 0, 2. Matching is exact string equality, and an empty SelectedColumns gives nothing.
    /// </summary>
    public IEnumerable<int> GetSelectedColumnIndexes() =>
        ColumnMappings.Mappings.Select((mapping, index) => !SelectedColumns.Contains(mapping.Source.Name) ? -1 : index).Where(index => index >= 0);
    /// <summary>
    /// Complement of the method above: the same example gives 1, and an empty SelectedColumns gives
    /// every position.
    /// </summary>
    public IEnumerable<int> GetUnselectedColumnIndexes() =>
        ColumnMappings.Mappings.Select((mapping, index) => SelectedColumns.Contains(mapping.Source.Name) ? -1 : index).Where(index => index >= 0);
}

[Util.Json.Attributes.ToJson(IgnoreEmptyCollection = true, IgnoreEmptyNotNullString = true)]
public class TableReplicationPlan
{
    public Meta.QualifiedName Name { get; init; }
    public Meta.QualifiedName TargetName { get; init; }
    public bool IsSelected { get; init; }
    public bool IsManuallyMapped { get; init; }
    public ReplicationEngine.Options.TableCreation TableCreation { get; init; }
    [JsonPropertyName("CreationMode")]
    public ReplicationEngine.Options.TableCreation CreationMode { init => TableCreation = value; }
    public ReplicationEngine.Options.TableIndexing TableIndexing{get;init;}
    public Meta.LoadMode LoadMode { get; init; }
    public ReplicationEngine.Options.DataCopying Copying { get; init; }
    [JsonPropertyName("CopyingMode")]
    public ReplicationEngine.Options.DataCopying CopyingMode { init => Copying = value; }
    public bool CreateIndexes { get; init; }
    public bool CreateForeignKeys { get; init; }
    public bool UseComputeExpressions { get; init; } = false;
    public RecordStatistics ComparisonStats{get;set;}
    public string VersioningColumnName{get;init;}
    public bool PartitioningSourceOnly{get;init;}
    public string[] PartitioningWhereExpressions{get;init;} = [];
    public string CustomTableOptions{get;init;}
    public int SliceCount{get;init;}
    public string SliceColumn{get;init;}
    public string SourceWhereClause{get;init;}
    public string TargetWhereClause{get;init;}
    public bool UsingCustomComparisonKey {get;init;}
    public string[] SourceComparisonKey{get;init;}
    /// <summary>
    /// The empty-array and new-object defaults keep a plan built without these members from holding
    /// null collections or statistics.
    /// </summary>
    public ColumnDefinition2[] Columns { get; init; } = [];
    public IndexDefinition[] Indexes{get;init;} = [];
    public ForeignKeyDefinition[] Constraints{get;init;} = [];
    public TableStatistics SourceTableData{get;init;} = new();
    public LicenseRecord CutOff{get;init;} = new();
    public bool IngestionCodeUseCustom{get;set;}
    public string IngestionCodeCustom{get;set;}
    public ReplicationEngine.Options.DataValidation DataValidation{get;set;} = default;
}
public record StorageTarget
{
    public Meta.ConnInfo ConnInfo{get;init;}
    public Meta.ConnInfos.StorageConnInfo StorageConnInfo{get;set;}
    public Meta.QualifiedName TableName {get;init;}
    public bool IsReadOnly{get;init;}
    /// <summary>
    /// Nullable, so having no value means no temperature was given.
    /// </summary>
    public Meta.FileStorage.StorageTemperature? Temperature {get;init;}
}
