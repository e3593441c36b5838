/*
 * The saved form of one TableReplicationConfig inside a ReplicationProject2 (the project file):
 * ReplicationProject3.ToDefinition writes it and TableReplicationConfig.LoadFromDefinition reads it
 * back. CutOffSettings holds the table's cut-off column and values, TargetColumnSettings one column's target
 * settings.
 */
#nullable disable

using Meta;
using Meta.FileStorage;

using ReplicationEngine.Options;

/// <summary>
/// Every property is a plain get/set auto-property that neither checks nor changes what it is
/// given, and nullable annotations are off, so any reference value left unset reads as null.
/// </summary>
public sealed class TableReplicationDefinition
{
    public QualifiedName Name { get; set; }

    public TableStatistics SourceTableData { get; set; }

    public QualifiedName TargetName { get; set; }

    public bool IsSelected { get; set; }

    public bool UsingCustomComparisonKey { get; set; }

    public string[] SourceComparisonKey { get; set; }

    public bool IsManuallyMapped { get; set; }

    public TableCreation TableCreation { get; set; }

    public LoadMode LoadMode { get; set; }

    public TableIndexing TableIndexing { get; set; }

    public DataCopying Copying { get; set; }

    public bool CreateIndexes { get; set; }

    public bool CreateForeignKeys { get; set; }

    public bool UseComputeExpressions { get; set; }

    public string CustomTableOptions { get; set; }

    public DataValidation DataValidation { get; set; }

    /// <summary>
    /// A TableStats, so GetDifferencesTotal adds AddedRecords, ChangedRecords and DeletedRecords,
    /// and GetTotalRecords adds EqualRecords to that sum; for example, 5 equal, 2 added, 1 changed
    /// and 0 deleted give 3 differences and 8 rows in all.
    /// </summary>
    public TableStats ComparisonStats { get; set; }

    public string VersioningColumnName { get; set; }

    public bool PartitioningSourceOnly { get; set; }

    public string[] PartitioningWhereExpressions { get; set; }

    public string SourceWhereClause { get; set; }

    public string TargetWhereClause { get; set; }

    /// <summary>
    /// No bound is kept here, and an unset count reads as 0.
    /// </summary>
    public int SliceCount { get; set; }

    public string SliceColumn { get; set; }

    public bool IngestionCodeUseCustom { get; set; }

    public string IngestionCodeCustom { get; set; }

    public TargetColumnSettings[] Columns { get; set; }

    public IndexDefinition3[] Indexes { get; set; }

    public ColumnMapping[] Constraints { get; set; }

    public CutOffSettings CutOff { get; set; }
}

public sealed class CutOffSettings
{
    public string ColumnName { get; set; }

    public string WarmValue { get; set; }

    public string HotValue { get; set; }

    public StorageTemperature StorageTemperature { get; set; }
}

/// <summary>
/// One element of the definition's Columns array, where Name and TargetName are separate strings,
/// so a column can carry a target name that differs from its own.
/// </summary>
public sealed class TargetColumnSettings
{
    public string Name { get; set; }

    public bool IsSelected { get; set; }

    public bool IsUserDefined { get; set; }

    public string TargetName { get; set; }

    public string TargetDatatypeName { get; set; }

    public string TargetArrayDataTypeName { get; set; }

    public int TargetPrecision { get; set; }

    public int TargetScale { get; set; }

    public bool TargetNotNull { get; set; }

    public string TargetDefault { get; set; }

    public bool TargetIncrementing { get; set; }

    public string TargetComment { get; set; }

    public string TargetCollation { get; set; }

    /// <summary>
    /// Nullable, so besides true and false it can hold null, a third state that a reader has to
    /// handle apart from false.
    /// </summary>
    public bool? TargetCaseSpecific { get; set; }

    public string TargetCharacterSet { get; set; }

    public QualifiedName TargetUserTypeName { get; set; }

    public string TargetComputeExpression { get; set; }
}
