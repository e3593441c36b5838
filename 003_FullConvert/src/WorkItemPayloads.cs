/*
 * The payloads a WorkItem2 carries, one per work-item type: written from the places
 * that build them (ReplicationPlanner, ScriptRunner, RecordCounter, TableExporter, DatabaseConnector,
 * DataLoadWorkflow, ComparisonRunner) and the handlers that read them (MainWindowViewModel,
 * TableCreator, BoundaryQuery, SanitizeTaskFactory). Each holds only the values its callers set and read.
 */
#nullable disable

using Meta;
using Meta.Model;
using Meta.FileStorage;
using Meta.Loader;
using MetaAdapter.Base.Model;
using ReplicationEngine;
using ReplicationEngine.WorkItems.Metadata;

/// <summary>A metadata read: which database (alias), source or target side, which section, and for single-table sections the table.</summary>
public sealed record MetadataRequest
{
    public bool IsTarget { get; init; }
    public string DatabaseName { get; init; }
    public bool IncludeViews { get; init; }
    public MetadataSection SetsSection { get; set; }
    public QualifiedName TableName { get; init; }

    public void SetSection(MetadataSection section) => SetsSection = section;

    /// <summary>The request reads one section; adding one where none is set makes it that section.</summary>
    public void AddSection(MetadataSection section) => SetsSection = section;
}

/// <summary>A schema the target is to create.</summary>
public sealed class SchemaDefinition
{
    public string SchemaName { get; set; }
}

/// <summary>A CREATE TABLE request: SQL for relational targets, or the columns of a file target (InitializeFile).</summary>
public sealed class TableDefinition
{
    private QualifiedName fullName;
    private QualifiedName targetFullName;
    private LoaderColumnInfo[] columns;
    private MappingRule mappingRule;
    private string sql;
    private string resolvedSourceName;
    private string resolvedTargetName;
    private string distributionDdl;

    public CreateTableType Type { get; set; }

    public void SetFullName(QualifiedName value) => fullName = value;
    public void SetTargetFullName(QualifiedName value) => targetFullName = value;
    public void SetColumns(LoaderColumnInfo[] value) => columns = value;
    public void SetMappingRule(MappingRule value) => mappingRule = value;
    public void SetSql(string value) => sql = value;
    public void SetResolvedSourceName(string value) => resolvedSourceName = value;
    public void SetResolvedTargetName(string value) => resolvedTargetName = value;
    public void SetDistributionDdl(string value) => distributionDdl = value;
    public QualifiedName GetFullName() => fullName;
    public QualifiedName GetTargetFullName() => targetFullName;
    public LoaderColumnInfo[] GetColumns() => columns;
    public MappingRule GetMappingRule() => mappingRule;
    public string GetSql() => sql;
    /// <summary>The table's constraints (its foreign keys), kept with the definition.</summary>
    public ColumnMapping[] ColumnMappings { get; set; }
}

/// <summary>An index to create on the target: the table, the index name, its statements and columns.</summary>
public sealed class IndexDefinition2
{
    private QualifiedName objectName;
    private QualifiedName targetObjectName;
    private string indexName;
    private string[] elementSql;
    private string[] indexColumns;

    public IndexType Type { get; set; }

    public void SetObjectName(QualifiedName value) => objectName = value;
    public void SetTargetObjectName(QualifiedName value) => targetObjectName = value;
    public void SetIndexName(string value) => indexName = value;
    public void SetElementSql(string[] value) => elementSql = value;
    public void SetIndexColumns(string[] value) => indexColumns = value;
    public string[] GetIndexColumns() => indexColumns;
    /// <summary>The statements that create the index, tried in order until one succeeds.</summary>
    public string[] GetElementSql() => elementSql;
    public QualifiedName GetObjectName() => objectName;
    public string GetIndexName() => indexName;
    public QualifiedName GetTargetObjectName() => targetObjectName;
}

/// <summary>Source and target name of a table to truncate or create (TableCreator reads them as GetSourceName and GetTargetName).</summary>
public sealed class NameMapping
{
    private QualifiedName sourceName;
    private QualifiedName targetName;

    public void SetSourceName(QualifiedName value) => sourceName = value;
    public void SetTargetName(QualifiedName value) => targetName = value;
    public QualifiedName GetSourceName() => sourceName;
    public QualifiedName GetTargetName() => targetName;
}

/// <summary>A delta copy of one table: its names, the primary keys on each side, and the target filter.</summary>
public sealed class DeltaCopyInfo
{
    private QualifiedName sourceName;
    private QualifiedName targetName;
    private string[] sourceKeys;
    private string[] targetKeys;

    public string TargetWhereClause { get; set; }

    public void SetSourceName(QualifiedName value) => sourceName = value;
    public void SetTargetName(QualifiedName value) => targetName = value;
    public void SetSourceKeys(string[] value) => sourceKeys = value;
    public void SetTargetKeys(string[] value) => targetKeys = value;
}

/// <summary>The connections a run opens: the source connections with their aliases, and the target.</summary>
public sealed class ConnectRequest
{
    public string[] SourceAliases { get; set; }
    public ConnInfo[] SourceConnections { get; set; }
    public ConnInfo TargetConnection { get; set; }
}

/// <summary>A record count of one table (or one partition of it, with its filter).</summary>
public sealed class CountRequest
{
    private QualifiedName tableName;
    private int partition;

    /// <summary>The filter the count runs with; null counts the whole table.</summary>
    public string Filter;

    public void SetTableName(QualifiedName value) => tableName = value;
    public void SetPartition(int value) => partition = value;
    public QualifiedName GetTableName() => tableName;
    public int GetPartition() => partition;
}

/// <summary>A script to run on the source or target, with the message that reports it.</summary>
public sealed class ScriptPayload
{
    public bool IsTarget { get; set; }

    /// <summary>The script text.</summary>
    public string Text;

    public string Message { get; set; }
}

/// <summary>One table to export: its target name, both column sets, the run date, storage and status, and the source filter.</summary>
public sealed class ExportInfo(
    QualifiedName targetName,
    ColumnModel[] sourceColumns,
    ColumnModel[] targetColumns,
    DateTime runDate,
    StorageTemperature temperature,
    TransferStatus status,
    string sourceWhere)
{
    public QualifiedName TargetName { get; } = targetName;
    public ColumnModel[] SourceColumns { get; } = sourceColumns;
    public ColumnModel[] TargetColumns { get; } = targetColumns;
    public DateTime RunDate { get; } = runDate;
    public StorageTemperature Temperature { get; } = temperature;
    public TransferStatus Status { get; } = status;
    public string SourceWhere { get; } = sourceWhere;
}

/// <summary>One table load: the table, the staging table it goes through, and the source filter.</summary>
public sealed class LoadTableDataItem
{
    public QualifiedName TableName { get; set; }
    public QualifiedName StagingTableName { get; set; }
    public string SourceTableCondition { get; set; }
    /// <summary>The load itself (set by the planner's slice planner): the source table, its
    /// columns and column expressions, the target columns, the load mode and the slice's progress.</summary>
    public QualifiedName SourceName { get; set; }
    public TableColumn[] SourceColumns { get; set; }
    public TableColumn[] TargetColumns { get; set; }
    public string[] Expressions { get; set; }
    public LoadMode LoadMode { get; set; }
    public TransferStatus Status { get; set; }
    /// <summary>A trial run: the reader marks the rows it passes on (TransformingReader.IsTrial).</summary>
    public bool IsTrial { get; set; }
    /// <summary>Where a SIARD target's writer puts the table (the planner's table from ConversionStart).</summary>
    public DirectTableWriterInfo WriterInfo { get; set; }
}

/// <summary>The cleanup after a table load: the table, its staging table, and the filter of the rows (MainWindowViewModel reads GetTableName and Condition).</summary>
public sealed class CleanupInfo(QualifiedName tableName, QualifiedName stagingTableName, string condition)
{
    public QualifiedName StagingTableName { get; } = stagingTableName;

    /// <summary>The filter of the rows to remove; empty removes all.</summary>
    public string Condition = condition;

    public QualifiedName GetTableName() => tableName;
}

/// <summary>A comparison by row version: both tables, the version (key) column on each side with its type, and the target filter.</summary>
public sealed class BoundarySpec(
    QualifiedNameModel sourceTableName,
    string keyColumn,
    ColumnType sourceKeyDataType,
    QualifiedNameModel targetTableName,
    string targetKeyColumn,
    ColumnType targetKeyDataType,
    string condition)
{
    public QualifiedNameModel SourceTableName { get; } = sourceTableName;
    public string KeyColumn { get; } = keyColumn;
    public ColumnType SourceKeyDataType { get; } = sourceKeyDataType;
    public QualifiedNameModel TargetTableName { get; } = targetTableName;
    public string TargetKeyColumn { get; } = targetKeyColumn;
    public ColumnType TargetKeyDataType { get; } = targetKeyDataType;
    public string Condition { get; } = condition;
}

/// <summary>A comparison item's statistics: the TableStats of the group it belongs to (its IdRunTable is the item's target id).</summary>
public sealed class ComparisonInfo
{
    public TableStats Stats { get; set; }
    /// <summary>The comparison of one table (set by the planner's CompareData stage): both tables,
    /// the mapped column pairs, the source key columns the rows
    /// are matched on, both filters, what counts as a difference, and the folder the diff files go to.</summary>
    public QualifiedName SourceName { get; set; }
    public QualifiedName TargetName { get; set; }
    public Meta.Loader.LoaderColumnMappingSet ColumnMappings { get; set; }
    public string[] KeyColumns { get; set; }
    public string SourceWhere { get; set; }
    public string TargetWhere { get; set; }
    public ReplicationEngine.Options.DataComparisonOptions Options { get; set; }
    public string DiffPath { get; set; }
}
