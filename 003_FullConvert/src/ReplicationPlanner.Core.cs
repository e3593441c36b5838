/*
 * The planner's own state, which its other parts use (issue 11): the run it plans (the request as
 * Plan, the project as Catalog, its options, the operation), the tables of the run, the stage it is
 * in, and the queue through which it hands work items to the replicator. EnqueueSourceTarget puts
 * an item on the queue and counts it as pending; WaitForIdleAsync (ReplicationPlanner.7.cs) hands
 * the queued batch to the replicator's batch handler and waits until OnWorkerCompleted has counted
 * every pending item back. Errors and messages go to the notifier (the run's ReplicationHandler).
 */
#nullable disable

using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

using Meta;
using Meta.FileStorage;
using Meta.Interfaces;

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
    private int offset;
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
            pfl = EnqueueSourceTarget,
            pfm = EnqueueSourceTarget,
            pfo = EnqueueSourceTarget,
            pfh = Notifier.SetCounter,
            pfr = ReportMessage,
            pfq = ReportError,
            pfp = WaitForIdleAsync
        };
    }

    private ConversionRequest Plan { get; }

    private ReplicationProject3 Catalog { get; }

    private ReplicationOptionsViewModel Options => Catalog.GetProjectSettings();

    private ReplicationHandler Notifier { get; }

    private WorkItemHandlers RunSettings { get; }

    /// <summary>Items queued since the last batch was handed to the workers.</summary>
    private ConcurrentQueue<(WorkItem2, WorkerConnectivity)> WorkerQueue { get; } = new();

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

    public void SetOffset(int value) => offset = value;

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
        WorkerQueue.Enqueue((item, WorkerConnectivity.SourceAndTarget));
    }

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

    /// <summary>The stage start: the stage clock restarts and the notifier hears of it (ReplicationPlanner.2.cs).</summary>
    private Task ExecuteStagesAsync() => ResetStageAsync();

    private Task OnStageCompletedAsync(ResultTuple result) =>
        Notifier.OnStageEndAsync(new ProgressReport(GetStage(), result, ElapsedClock.Elapsed));
}
