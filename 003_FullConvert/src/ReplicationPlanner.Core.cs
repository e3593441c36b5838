/*
 * The planner's own state, which its other parts use: the run it plans (the request as
 * Plan, the project as Catalog, its options, the operation), the tables of the run, the stage it is
 * in, and the queue through which it hands work items to the replicator. EnqueueSourceTarget puts
 * an item on the queue and counts it as pending; WaitForIdleAsync (ReplicationPlanner.OrderedLoad.cs) hands
 * the queued batch to the replicator's batch handler and waits until OnWorkerCompleted has counted
 * every pending item back. Errors and messages go to the notifier (the run's ReplicationHandler).
 */
#nullable disable

using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using Meta.Model;

using ReplicationEngine;

using Util;

public sealed partial class ReplicationPlanner
{
    private static int runCounter;

    private readonly int partitions;
    private readonly ReplicationOperation operation;
    private readonly CancellationToken cancellationToken;
    private readonly int runNumber = Interlocked.Increment(ref runCounter);
    private readonly DateTime startedAt = DateTime.Now;
    private readonly Stopwatch runClock = new();
    private readonly ExportContext context;
    private TableReplicationConfig[] tables;
    private ExecutionOptions storage;
    private string currentLabel;
    private ulong offset;
    private ProgressStage stage;
    private ProgressStage previousStage;
    private StorageTemperature temperature;
    private int processedCount;

    public ReplicationPlanner(int partitions, ConversionRequest request, ReplicationProject3 project, ReplicationOperation operation,
        WorkItemHandlers handlers, ErrorReporter errorReporter, CancellationToken cancel)
    {
        this.partitions = partitions;
        Plan = request;
        Catalog = project;
        this.operation = operation;
        RunSettings = handlers;
        // The run's handler relays the planner's stages, counts, messages and errors.
        Notifier = (ReplicationHandler)errorReporter;
        cancellationToken = cancel;
        tables = project.SelectedTables.ToArray();
        context = new ExportContext
        {
            EnqueueWorkItem = EnqueueSourceTarget,
            EnqueueSecondaryWorkItem = EnqueueSourceTarget,
            EnqueueImport = EnqueueSourceTarget,
            SetStepCount = Notifier.SetCounter,
            ReportMessage = ReportMessage,
            ReportError = ReportError,
            WaitForIdleAsync = WaitForIdleAsync,
            WorkQueue = GetQueuedItemsAsync
        };
    }

    private ConversionRequest Plan { get; }

    private ReplicationProject3 Catalog { get; }

    private ReplicationOptionsViewModel Options => Catalog.GetProjectSettings();

    private ReplicationHandler Notifier { get; }

    private WorkItemHandlers RunSettings { get; }

    /// <summary>Items queued since the last batch was handed to the workers.</summary>
    private ConcurrentQueue<(WorkItem2, WorkerConnectivity)> WorkerQueue { get; } = new();

    /// <summary>
    /// Items every worker carries out (Connect, Disconnect: each worker holds its own connections); the next
    /// WaitForIdleAsync sends one numbered clone of each to every worker through the item handler.
    /// </summary>
    private ConcurrentQueue<WorkItem2> EveryWorkerQueue { get; } = new();

    /// <summary>Every item queued in the run, in queue order (the run's work queue that ExportContext.WorkQueue reads).</summary>
    private ConcurrentQueue<WorkItem2> QueuedItems { get; } = new();

    /// <summary>Completed by OnWorkerCompleted when the last pending item is done.</summary>
    private TaskCompletionSource Completion { get; set; }

    /// <summary>Items queued and not yet done.</summary>
    private int ProcessedCount => Volatile.Read(ref processedCount);

    /// <summary>Restarted for each stage.</summary>
    private Stopwatch ElapsedClock { get; } = new();

    public string StatusText => GetStage().ToString();

    public TableReplicationConfig[] GetTables() => tables;

    private void SetTables(TableReplicationConfig[] value) => tables = value;

    public int GetTableCount() => tables.Length;

    public IDatabase GetPrimaryDatabase() => Catalog.GetPrimaryDatabase();

    public IDatabase[] GetDatabases() => Catalog.GetDatabases();

    private IDatabase GetDatabaseByAlias(string alias) => Catalog.GetDatabase(alias);

    private IDatabase GetTableDatabase(TableReplicationConfig table) => Catalog.GetDatabase(table.Name.DatabaseAlias);

    private IEngine GetEngine() => GetPrimaryDatabase().Engine;

    private EngineType GetEngineKind() => GetEngine().Type;

    private ReplicationOperation GetOperation() => operation;

    private CancellationToken GetCancellationToken() => cancellationToken;

    public ExecutionOptions GetStorage() => storage;

    public void SetStorage(ExecutionOptions value) => storage = value;

    public void SetCurrentLabel(string value) => currentLabel = value;

    public void SetOffset(ulong value) => offset = value;

    public ProgressStage GetStage() => stage;

    private void SetStage(ProgressStage value) => stage = value;

    /// <summary>The stage that failed last, for the run report.</summary>
    public ProgressStage GetPreviousStage() => previousStage;

    private void SetPreviousStage(ProgressStage value) => previousStage = value;

    private StorageTemperature GetTemperature() => temperature;

    private void SetTemperature(StorageTemperature value) => temperature = value;

    public DateTime GetStartedAt() => startedAt;

    public TimeSpan GetElapsed() => runClock.Elapsed;

    public int GetRunNumber() => runNumber;

    public ExportContext GetContext() => context;

    /// <summary>Queues an item for a worker connected to the source and the target.</summary>
    private void EnqueueSourceTarget(WorkItem2 item)
    {
        Interlocked.Increment(ref processedCount);
        // Every item runs with the planner's execution options, also the ones the job helpers build.
        item.Context ??= GetStorage();
        QueuedItems.Enqueue(item);
        if (item.Type is ReplicationEngine.WorkItems.WorkItemType.Connect or ReplicationEngine.WorkItems.WorkItemType.Disconnect)
        {
            // One clone per worker, each counted back by OnWorkerCompleted.
            Interlocked.Add(ref processedCount, RunSettings.GetConcurrencyLimit() - 1);
            EveryWorkerQueue.Enqueue(item);
            return;
        }

        WorkerQueue.Enqueue((item, WorkerConnectivity.SourceAndTarget));
    }

    /// <summary>The items of the given types queued so far in the run.</summary>
    private Task<IEnumerable<WorkItem2>> GetQueuedItemsAsync(ReplicationEngine.WorkItems.WorkItemType[] types) =>
        Task.FromResult<IEnumerable<WorkItem2>>(QueuedItems.Where(item => types.Contains(item.Type)).ToArray());

    /// <summary>Called by the runner once for every item a worker finished, cancelled or not.</summary>
    public void OnWorkerCompleted()
    {
        if (Interlocked.Decrement(ref processedCount) <= 0)
        {
            Completion?.TrySetResult();
        }
    }

    /// <summary>Drops what is still queued and releases a caller waiting for the queue.</summary>
    public void ResetQueue()
    {
        WorkerQueue.Clear();
        EveryWorkerQueue.Clear();
        Interlocked.Exchange(ref processedCount, 0);
        Completion?.TrySetResult();
    }

    /// <summary>An error under the table's index (null: the run as a whole).</summary>
    private void ReportError(int? tableIndex, string source, Exception exception)
    {
        var alert = new AlertMessage { Message = exception?.Message ?? source };
        alert.SetSourceName(source);
        alert.SetTrace(exception?.StackTrace);
        alert.SetTableIndex(tableIndex);
        alert.SetRunNumber(GetRunNumber());
        Notifier.OnWarningRaised(alert);
    }

    /// <summary>A warning under the table's index (null: the run as a whole).</summary>
    private void ReportMessage(int? tableIndex, string message)
    {
        var record = new ValueRecord { Message = message };
        record.SetTableIndex(tableIndex);
        record.SetStageId((int)GetStage());
        Notifier.OnMessageLogged(record);
    }

    /// <summary>
    /// The figures a table's transfer starts from: its run index, its slices (a table read in more
    /// than one slice is a job group of its own) and the rows this run takes.
    /// </summary>
    private static TableStats BuildTableStats(TableReplicationConfig table) => new()
    {
        IdRunTable = table.GetRetryCount(),
        IdJobGroup = table.GetSliceCount() > 1 ? table.GetRetryCount() : null,
        Slices = Math.Max(1, table.GetSliceCount()),
        RecordsTotal = table.GetTableOptions().RecordsRun ?? table.GetTableOptions().Records ?? 0
    };

    /// <summary>
    /// Splits the tables for a load into an existing target: the tables that a foreign key of the
    /// target links (Leading, ordered so that a referenced table comes before the tables that
    /// reference it; tables in a cycle keep their order) and the others (Remaining), which need no
    /// order.
    /// </summary>
    private static (TableReplicationConfig[] Remaining, TableReplicationConfig[] Leading) SplitTablesByDependency(
        TableReplicationConfig[] tables, List<TableFkInfo> fkInfos)
    {
        var keys = fkInfos ?? [];
        bool IsLinked(TableReplicationConfig table) =>
            keys.Any(fk => Equals(fk.TableName, table.TargetName) || Equals(fk.ForeignTableName, table.TargetName));

        var pending = tables.Where(IsLinked).ToList();
        var leading = new List<TableReplicationConfig>(pending.Count);
        while (pending.Count > 0)
        {
            // Next come the tables whose referenced tables are all placed already (or outside the set).
            var ready = pending.Where(table => keys
                    .Where(fk => Equals(fk.TableName, table.TargetName) && !Equals(fk.ForeignTableName, table.TargetName))
                    .All(fk => !pending.Any(other => Equals(other.TargetName, fk.ForeignTableName))))
                .ToList();
            if (ready.Count == 0)
            {
                ready = pending;
            }

            leading.AddRange(ready);
            pending = pending.Except(ready).ToList();
        }

        return (tables.Where(table => !IsLinked(table)).ToArray(), leading.ToArray());
    }

    /// <summary>The target name of the table's one incrementing column; null with none or several.</summary>
    private static string GetSingleTargetName(TableReplicationConfig table)
    {
        var incrementing = table.GetActiveColumns().Where(static c => c.TargetIncrementing).ToArray();
        return incrementing.Length == 1 ? incrementing[0].TargetName : null;
    }

    /// <summary>The run's table that becomes the given target table.</summary>
    private TableReplicationConfig FindSelectedTable(QualifiedName targetName) =>
        GetTables().FirstOrDefault(table => Equals(table.TargetName, targetName));

    private IEnumerable<TableReplicationConfig> GetTablesToExport() => GetTables();

    private bool CanUseSingleInserts() => Options.GetSingleInserts();

    /// <summary>No other table of the target references this one through a foreign key.</summary>
    private bool AllForeignKeysSatisfied(QualifiedName name) =>
        !GetPrimaryDatabase().FkInfos.Any(fk => Equals(fk.ForeignTableName, name) && !Equals(fk.TableName, name));

    /// <summary>The target tables whose foreign keys reference this one.</summary>
    private IEnumerable<QualifiedName> GetReferencingTables(QualifiedName name) =>
        GetPrimaryDatabase().FkInfos.Where(fk => Equals(fk.ForeignTableName, name) && !Equals(fk.TableName, name)).Select(static fk => fk.TableName);

    /// <summary>
    /// The foreign key of the table as the target creates it: on the table's target, named by the
    /// constraint's target name, referencing the foreign table's target columns.
    /// </summary>
    private static ForeignKeyDefinition BuildForeignKey(TableReplicationConfig table, ColumnMapping mapping)
    {
        if (mapping?.TargetForeignTableName is null || mapping.TargetColumns.Length == 0)
        {
            return null;
        }

        var foreignKey = new ForeignKeyDefinition();
        foreignKey.SetReferencedTable(table.TargetName);
        foreignKey.SetChildTable(mapping.TargetForeignTableName);
        foreignKey.SetChildAlias(mapping.TargetName);
        foreignKey.SetParentColumns(mapping.TargetColumns);
        foreignKey.SetReferencedColumns(mapping.TargetForeignColumns);
        foreignKey.SetOnDeleteAction(mapping.TargetForeignKeyDeleteAction);
        foreignKey.SetOnUpdateAction(mapping.TargetForeignKeyUpdateAction);
        return foreignKey;
    }

    /// <summary>The foreign keys of the run's tables that are to be created on their targets.</summary>
    private List<(TableReplicationConfig, ColumnMapping)> GetPendingForeignKeys() =>
        GetTables()
            .Where(static table => table.CreateForeignKeys && table.Status.OriginalOrReservedDesign())
            .SelectMany(static table => table.GetConstraints().Select(constraint => (table, constraint)))
            .ToList();

    /// <summary>Queues the creation of one foreign key; null when none can be built for it.</summary>
    private WorkItem2 CreateForeignKeyItem((TableReplicationConfig Table, ColumnMapping Mapping) foreignKey)
    {
        ForeignKeyDefinition definition = BuildForeignKey(foreignKey.Table, foreignKey.Mapping);
        if (definition is null)
        {
            return null;
        }

        var item = new WorkItem2 { Type = ReplicationEngine.WorkItems.WorkItemType.CreateForeignKey, Context = GetStorage() };
        item.SetTargetId(foreignKey.Table.GetRetryCount());
        item.SetForeignKey(definition);
        EnqueueSourceTarget(item);
        return item;
    }

    /// <summary>A key that cascades deletes or updates: the next one waits until it exists.</summary>
    private bool HasCascadingForeignKey(WorkItem2 item) =>
        item.GetForeignKey() is { } key && (key.GetOnDeleteAction() == ForeignKeyAction.Cascade || key.GetOnUpdateAction() == ForeignKeyAction.Cascade);

    /// <summary>
    /// Groups the foreign keys by their table's depth: keys of tables that reference no other table
    /// with pending keys come first, then the keys of the tables that reference those, and so on;
    /// tables in a cycle go to the last level.
    /// </summary>
    private static IEnumerable<List<(TableReplicationConfig, ColumnMapping)>> GroupForeignKeysByDependencyLevel(List<(TableReplicationConfig, ColumnMapping)> foreignKeys)
    {
        var pending = foreignKeys.ToList();
        while (pending.Count > 0)
        {
            var level = pending
                .Where(key => !pending.Any(other => !ReferenceEquals(other.Item1, key.Item1) && Equals(other.Item1.Name, key.Item2.ForeignTableName)))
                .ToList();
            if (level.Count == 0)
            {
                level = pending;
            }

            yield return level;
            pending = pending.Except(level).ToList();
        }
    }

    /// <summary>The comparison a run makes: rows added, changed and deleted, with the target's data in the diff files.</summary>
    private static ReplicationEngine.Options.DataComparisonOptions DefaultComparisonOptions => new()
    {
        DetectInserts = true,
        DetectUpdates = true,
        DetectDeletes = true
    };

    /// <summary>Runs the stages of the operation.</summary>
    public async Task<ResultTuple> ExecuteAsync()
    {
        runClock.Start();
        try
        {
            return await RunStagesAsync();
        }
        finally
        {
            runClock.Stop();
        }
    }

    /// <summary>The stage start: the stage clock restarts and the notifier hears of it (ReplicationPlanner.IndexesAndForeignKeys.cs).</summary>
    private Task ExecuteStagesAsync() => ResetStageAsync();

    private Task OnStageCompletedAsync(ResultTuple result) =>
        Notifier.OnStageEndAsync(new ProgressReport(GetStage(), result, ElapsedClock.Elapsed));
}
