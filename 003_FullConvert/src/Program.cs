/*
 * Queues one import work item per table under a shared lock, and defines a comparison result with
 * value equality and a trace listener that forwards text to a delegate. ScheduleImport checks two
 * static name bags so that a non-sliced table is queued at most once per storage kind. It then
 * rebuilds the table's columns, fills DataImportSettings, asks the importer for the target engine
 * for its SQL scripts, and passes the work item to exportContext.EnqueueImport. A failure is reported
 * through exportContext.ReportError rather than thrown.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Base.Import;
using MetaAdapter.Base.Model;
using ReplicationEngine.WorkItems;
using Util.Extensions;

public static class ImportScheduler
{
    /// <summary>
    /// Held for the whole of ScheduleImport, so that the Contains check and the Add on a bag act as
    /// one step. ConcurrentBag alone would let two threads both miss a name and both queue the
    /// table.
    /// </summary>
    public static Lock TableLock = new();
    /// <summary>
    /// Names of non-sliced, non-Cold tables already queued. ScheduleImport never removes an entry.
    /// </summary>
    public static readonly ConcurrentBag<QualifiedName> PersistentTableNames = [];
    /// <summary>
    /// Names of non-sliced Cold tables already queued. This bag is separate from
    /// PersistentTableNames, so one name can be queued once in each.
    /// </summary>
    public static readonly ConcurrentBag<QualifiedName> TemporaryTableNames = [];
    /// <summary>
    /// Runs synchronously and always returns a completed task. A null table throws at the first
    /// member access, and the catch then reports a null retry count.
    /// </summary>
    internal static Task ScheduleImport(IDatabase[] dbs, IDatabase dbTarget, TableReplicationConfig table, int partition, string fileName, DateTime timestamp, ExportContext exportContext)
    {
        try
        {
            using (TableLock.EnterScope())
            {
                // Sliced tables skip both the duplicate check and the column rebuild, so every
                // call for such a table queues another work item.
                if (!table.GetIsSlicedBySource())
                {
                    if (table.GetStorageTemperature() == StorageTemperature.Cold)
                    {
                        // Later calls for the same name and temperature stop here. For example,
                        // two calls for one Cold table with partitions 1 and 2 yield a single work
                        // item, which carries partition 1.
                        if (TemporaryTableNames.Contains(table.Name))
                        {
                            return Task.CompletedTask;
                        }
                        TemporaryTableNames.Add(table.Name);
                    }
                    else
                    {
                        if (PersistentTableNames.Contains(table.Name))
                        {
                            return Task.CompletedTask;
                        }
                        PersistentTableNames.Add(table.Name);
                    }
                    // Rebuilds the table's columns from ColumnArray before the target columns are
                    // read below. A null or empty ColumnArray leaves the current columns
                    // unchanged.
                    if (table.ColumnArray?.Length > 0)
                    {
                        table.ClearColumns();
                        ReadOnlySpanExtensions.ForEach<CustomizedColumn>(table.ColumnArray, table.AddColumn);
                    }
                }
                // True when any database in dbs is SQL Server and has a non-empty charset that
                // differs from the resource string. An empty dbs array gives false.
                var utf16 = dbs.Any((IDatabase a) => a.Engine.Type == EngineType.SQLServer && a.Info.Charset.HasContent() && a.Info.Charset != StringResources.GetString(-1029289500));
                var add = table.GetActiveColumns().Any((CustomizedColumn a) => a.TargetIncrementing);
                TableColumn[] array = table.GetTargetTableColumns();
                // HasUnloadedTargetColumns is true when the selected and target column counts
                // differ, for example 6 against 5. ColumnsIntermidiate keeps only selected columns
                // that have a source column, and it is empty when ColumnArray is null. Custom
                // ingestion code is passed only when the table's flag is set; otherwise it is
                // null.
                DataImportSettings importSettings = new()
                {
                    TableNameSource = table.Name,
                    TableNameTarget = table.TargetName,
                    Columns = array.Select((TableColumn a) => (ColumnModel)a).ToArray(),
                    HasUnloadedTargetColumns = table.GetSelectedColumns().Length != array.Length,
                    ColumnsIntermidiate = table.ColumnArray?.Where((CustomizedColumn a) => a is { Selected: true, SourceColumn: not null }).Select((CustomizedColumn a) => (ColumnModel)a.SourceColumn).ToArray() ?? [],
                    Timestamp = timestamp,
                    Partition = partition,
                    Utf16 = utf16,
                    IdentityInsert = add,
                    IngestionCodeCustom = table.GetUseCustomIngestionCode() ? table.IngestionCodeCustom : null,
                    IsIngestionPerSlice = table.GetIsSlicedBySource(),
                    FileName = fileName
                };
                var dataImporter = IDataImporter.Creators[dbTarget.Engine.Type];
                // Must come after importSettings is filled, because GetScripts receives that
                // object, and the scripts are then stored on the same object.
                importSettings.SqlScripts = dataImporter.GetScripts(table.GetStorageTemperature(), dbTarget, importSettings);
                ImportSettingsRecord importRecord = new();
                importRecord.SetSettings(importSettings);
                WorkItem2 src = new()
                {
                    Type = WorkItemType.ImportData
                };
                src.SetImport(importRecord);
                src.SetTargetId(table.GetRetryCount());
                exportContext.EnqueueImport(src);
            }
        }
        catch (Exception ex)
        {
            // Reports the failure instead of rethrowing it. A name added to a bag before the
            // failure stays there, so later calls for that table return early.
            exportContext.ReportError(table?.GetRetryCount(), StringResources.GetString(-1029289959), ex);
        }
        return Task.CompletedTask;
    }
}
/// <summary>
/// Holds the outcome of comparing one table's rows between source and target: counts, hash lists,
/// column chunks and differing keys. Equality, hashing and Clone cover every field.
/// </summary>
public sealed class RecordComparisonResult : IEquatable<RecordComparisonResult>
{
    private int index;
    private QualifiedName tableName;
    private string name;
    private long sourceRowCount;
    private long equalRecords;
    private long targetRowCount;
    private long missingInSource;
    private long missingInTarget;
    private List<string[]> sourceHashes;
    private List<string[]> targetHashes;
    private List<(string[] m1, string[] m2, bool[] b1, bool[] b2)> columnChunks;
    private int mismatchCount;
    private string[] differingKeys;
    private string[] columnNames;
    /// <summary>
    /// Used by Clone. It copies references, so the clone shares the original's lists and arrays.
    /// </summary>
    protected RecordComparisonResult(RecordComparisonResult original)
    {
        index = original.index;
        tableName = original.tableName;
        name = original.name;
        sourceRowCount = original.sourceRowCount;
        equalRecords = original.equalRecords;
        targetRowCount = original.targetRowCount;
        missingInSource = original.missingInSource;
        missingInTarget = original.missingInTarget;
        sourceHashes = original.sourceHashes;
        targetHashes = original.targetHashes;
        columnChunks = original.columnChunks;
        mismatchCount = original.mismatchCount;
        differingKeys = original.differingKeys;
        columnNames = original.columnNames;
    }
    /// <summary>
    /// Only columnNames starts non-null, as an empty array; every other reference field stays null
    /// until it is set.
    /// </summary>
    public RecordComparisonResult()
    {
        columnNames = Array.Empty<string>();
    }
    /// <summary>
    /// The class is sealed, so both sides of the check in Equals always return this same type.
    /// </summary>
    protected Type EqualityContract()
    {
        return typeof(RecordComparisonResult);
    }
    public int GetIndex()
    {
        return index;
    }
    public void SetIndex(int value)
    {
        index = value;
    }
    public QualifiedName GetTableName()
    {
        return tableName;
    }
    public void SetTableName(QualifiedName value)
    {
        tableName = value;
    }
    public string Name
    {
        get
        {
            return name;
        }
        set
        {
            name = value;
        }
    }
    public long GetSourceRowCount()
    {
        return sourceRowCount;
    }
    public void SetSourceRowCount(long value)
    {
        sourceRowCount = value;
    }
    public long EqualRecords
    {
        get
        {
            return equalRecords;
        }
        set
        {
            equalRecords = value;
        }
    }
    public long GetTargetRowCount()
    {
        return targetRowCount;
    }
    public void SetTargetRowCount(long value)
    {
        targetRowCount = value;
    }
    public long GetMissingInSource()
    {
        return missingInSource;
    }
    public void SetMissingInSource(long value)
    {
        missingInSource = value;
    }
    public long GetMissingInTarget()
    {
        return missingInTarget;
    }
    public void SetMissingInTarget(long value)
    {
        missingInTarget = value;
    }
    public List<string[]> GetSourceHashes()
    {
        return sourceHashes;
    }
    public void SetSourceHashes(List<string[]> value)
    {
        sourceHashes = value;
    }
    public List<string[]> GetTargetHashes()
    {
        return targetHashes;
    }
    public void SetTargetHashes(List<string[]> value)
    {
        targetHashes = value;
    }
    public List<(string[] m1, string[] m2, bool[] b1, bool[] b2)> ColumnChunks
    {
        get
        {
            return columnChunks;
        }
        set
        {
            columnChunks = value;
        }
    }
    public int GetMismatchCount()
    {
        return mismatchCount;
    }
    public void SetMismatchCount(int value)
    {
        mismatchCount = value;
    }
    public string[] GetDifferingKeys()
    {
        return differingKeys;
    }
    public void SetDifferingKeys(string[] value)
    {
        differingKeys = value;
    }
    public string[] GetColumnNames()
    {
        return columnNames;
    }
    public void SetColumnNames(string[] value)
    {
        columnNames = value;
    }
    /// <summary>
    /// PrintMembers always returns true, so a space always goes before the closing brace.
    /// </summary>
    public override string ToString()
    {
        StringBuilder builder = new StringBuilder(StringResources.GetString(-1029289130));
        builder.Append(StringResources.GetString(-1029270013));
        if (PrintMembers(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }
    /// <summary>
    /// EnsureSufficientExecutionStack throws instead of overflowing when nested ToString calls go
    /// too deep. Lists and arrays are appended as objects, so the text shows their type name rather
    /// than their elements, and a null field adds nothing.
    /// </summary>
    protected bool PrintMembers(StringBuilder builder)
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResources.GetString(-1029289148));
        builder.Append(GetIndex().ToString());
        builder.Append(StringResources.GetString(-1029289100));
        builder.Append(GetTableName());
        builder.Append(StringResources.GetString(-1029269973));
        builder.Append(Name);
        builder.Append(StringResources.GetString(-1029289057));
        builder.Append(GetSourceRowCount().ToString());
        builder.Append(StringResources.GetString(-1029289081));
        builder.Append(EqualRecords.ToString());
        builder.Append(StringResources.GetString(-1029289041));
        builder.Append(GetTargetRowCount().ToString());
        builder.Append(StringResources.GetString(-1029289006));
        builder.Append(GetMissingInSource().ToString());
        builder.Append(StringResources.GetString(-1029288973));
        builder.Append(GetMissingInTarget().ToString());
        builder.Append(StringResources.GetString(-1029289456));
        builder.Append(GetSourceHashes());
        builder.Append(StringResources.GetString(-1029289420));
        builder.Append(GetTargetHashes());
        builder.Append(StringResources.GetString(-1029289378));
        builder.Append(ColumnChunks);
        builder.Append(StringResources.GetString(-1029289406));
        builder.Append(GetMismatchCount().ToString());
        builder.Append(StringResources.GetString(-1029289364));
        builder.Append(GetDifferingKeys());
        builder.Append(StringResources.GetString(-1029289316));
        builder.Append(GetColumnNames());
        return true;
    }
    public static bool operator !=(RecordComparisonResult left, RecordComparisonResult right)
    {
        return !(left == right);
    }
    public static bool operator ==(RecordComparisonResult left, RecordComparisonResult right)
    {
        // True when both operands are the same reference or both are null. A null left with a
        // non-null right gives false without calling Equals.
        return ReferenceEquals(left, right) || left is not null && left.Equals(right);
    }
    public override int GetHashCode()
    {
        // Mixes the type and each field with the same comparers that Equals uses, so equal objects
        // hash equally. A null field adds 0, and collections hash by reference.
        return (((((((((((((EqualityComparer<Type>.Default.GetHashCode(EqualityContract()) * -1521134295 + EqualityComparer<int>.Default.GetHashCode(index)) * -1521134295 + EqualityComparer<QualifiedName>.Default.GetHashCode(tableName)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(name)) * -1521134295 + EqualityComparer<long>.Default.GetHashCode(sourceRowCount)) * -1521134295 + EqualityComparer<long>.Default.GetHashCode(equalRecords)) * -1521134295 + EqualityComparer<long>.Default.GetHashCode(targetRowCount)) * -1521134295 + EqualityComparer<long>.Default.GetHashCode(missingInSource)) * -1521134295 + EqualityComparer<long>.Default.GetHashCode(missingInTarget)) * -1521134295 + EqualityComparer<List<string[]>>.Default.GetHashCode(sourceHashes)) * -1521134295 + EqualityComparer<List<string[]>>.Default.GetHashCode(targetHashes)) * -1521134295 + EqualityComparer<List<(string[] m1, string[] m2, bool[] b1, bool[] b2)>>.Default.GetHashCode(columnChunks)) * -1521134295 + EqualityComparer<int>.Default.GetHashCode(mismatchCount)) * -1521134295 + EqualityComparer<string[]>.Default.GetHashCode(differingKeys)) * -1521134295 + EqualityComparer<string[]>.Default.GetHashCode(columnNames);
    }
    public override bool Equals(object obj)
    {
        return Equals(obj as RecordComparisonResult);
    }
    public bool Equals(RecordComparisonResult other)
    {
        // Lists and arrays are compared by reference. Two results with separate lists of identical
        // content are unequal, while a result and its Clone are equal because they share those
        // lists.
        return ReferenceEquals(this, other) || other is not null && EqualityContract() == other.EqualityContract() && EqualityComparer<int>.Default.Equals(index, other.index) && EqualityComparer<QualifiedName>.Default.Equals(tableName, other.tableName) && EqualityComparer<string>.Default.Equals(name, other.name) && EqualityComparer<long>.Default.Equals(sourceRowCount, other.sourceRowCount) && EqualityComparer<long>.Default.Equals(equalRecords, other.equalRecords) && EqualityComparer<long>.Default.Equals(targetRowCount, other.targetRowCount) && EqualityComparer<long>.Default.Equals(missingInSource, other.missingInSource) && EqualityComparer<long>.Default.Equals(missingInTarget, other.missingInTarget) && EqualityComparer<List<string[]>>.Default.Equals(sourceHashes, other.sourceHashes) && EqualityComparer<List<string[]>>.Default.Equals(targetHashes, other.targetHashes) && EqualityComparer<List<(string[] m1, string[] m2, bool[] b1, bool[] b2)>>.Default.Equals(columnChunks, other.columnChunks) && EqualityComparer<int>.Default.Equals(mismatchCount, other.mismatchCount) && EqualityComparer<string[]>.Default.Equals(differingKeys, other.differingKeys) && EqualityComparer<string[]>.Default.Equals(columnNames, other.columnNames);
    }
    public RecordComparisonResult Clone()
    {
        return new RecordComparisonResult(this);
    }
}
public sealed class DelegateTraceListener : TraceListener
{
    private readonly Action<string> onWrite;
    public DelegateTraceListener(Action<string> onWrite)
    {
        ArgumentNullException.ThrowIfNull(onWrite, StringResources.GetString(-1029282188));
        this.onWrite = onWrite;
    }
    public override void WriteLine(string message)
    {
        // Goes through Write, so the delegate gets the message and the line break in one call;
        // "done" arrives as "done" followed by Environment.NewLine.
        Write(message + Environment.NewLine);
    }
    public override void Write(string message)
    {
        onWrite?.Invoke(message);
    }
}
