/*
 * The core of MetadataLoader that its other pieces call and that no file held:
 * the constructor and fields, the run state (stage, temperature, tables, pending batch), the
 * database lookups, the work queue's drain (FinishPendingWorkAsync), the log records, and the stage
 * loop's missing parts. RunCoreAsync runs RunPipelineAsync (MetadataLoader.TargetSchema.cs): the stage list
 * comes from StageBuilder (MetadataLoader.StagePlanning.cs) and RunCurrentStageAsync runs the loader method
 * that exists for each stage. Queued items reach the workers through the callbacks that
 * MetadataSource wraps; each finished item comes back as DecrementPendingAndSignal.
 */
#nullable disable

using System.Collections.Concurrent;
using System.Diagnostics;
using FullConvertConsole;
using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using ReplicationEngine;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using Util;

public sealed partial class MetadataLoader
{
    private readonly int workerId;
    private readonly ReplicationOptions2 databaseOptions;
    private readonly ReplicationProject metaContext;
    private readonly ReplicationSettings replicationOptions;
    private readonly ReplicationOperation operation;
    private readonly ReplicationCallbacks dispatcher;
    private readonly DataSource messageDispatcher;
    private readonly CancellationToken cancellationToken;

    /// <summary>
    /// Items that wait for the next drain, with the connectivity they need.
    /// </summary>
    private readonly ConcurrentQueue<(WorkItemState, WorkerConnectivity)> connectivityQueue = new();

    /// <summary>
    /// Items handed on and not yet finished; DecrementPendingAndSignal completes
    /// pendingWorkCompletion when it returns to zero.
    /// </summary>
    private int pendingWorkCount;
    private TaskCompletionSource pendingWorkCompletion = CompletedSource();
    private TaskCompletionSource flushCompletion;

    /// <summary>
    /// Time of the current stage; BeginStageAsync restarts it.
    /// </summary>
    private readonly Stopwatch stopwatch = new();
    private readonly Stopwatch runStopwatch = new();
    private DateTime startTime;

    private readonly DataComparisonOptions defaultComparisonOptions;

    private ReplicationTable[] tables;
    private NameOptions pendingBatch;
    private string currentLabel;
    private ProgressStage currentStage;
    private ProgressStage previousStage;
    /// <summary>
    /// Cold is the plain load of whole tables; the cut-off stages move it for their part.
    /// </summary>
    private StorageTemperature temperature = StorageTemperature.Cold;
    private ulong transferredBytes;

    public MetadataLoader(int workerId, ReplicationOptions2 options, ReplicationProject project, ReplicationOperation operation,
        ReplicationCallbacks callbacks, DataSource dataSource, CancellationToken cancellationToken)
    {
        this.workerId = workerId;
        databaseOptions = options;
        metaContext = project;
        replicationOptions = project.GetOptions();
        this.operation = operation;
        dispatcher = callbacks;
        messageDispatcher = dataSource;
        this.cancellationToken = cancellationToken;
        defaultComparisonOptions = replicationOptions;
        tables = project.GetTables().ToArray();
        startTime = DateTime.Now;
        runStopwatch.Start();
    }

    private static TaskCompletionSource CompletedSource()
    {
        var source = new TaskCompletionSource(TaskCreationOptions.RunContinuationsAsynchronously);
        source.TrySetResult();
        return source;
    }

    /// <summary>
    /// The run's tables come from the options' selection; ReplicateTablesStateMachine applies the
    /// project's settings to each and gives it its run id (the position under which MetadataSource
    /// files its records and errors) before the stage list, which reads those settings, is built.
    /// </summary>
    public async Task<ResultTuple> RunCoreAsync()
    {
        await ReplicateTablesAsync(false, databaseOptions.QualifiedNames, databaseOptions.TableSelection);
        return await RunPipelineAsync();
    }

    private Task ReplicateTablesAsync(bool includeAllTables, Meta.QualifiedName[] tableNames, TableSelection selection)
    {
        var machine = new ReplicateTablesStateMachine
        {
            Builder = System.Runtime.CompilerServices.AsyncTaskMethodBuilder.Create(),
            Owner = this,
            IncludeAllTables = includeAllTables,
            TableNames = tableNames,
            Selection = selection,
            State = -1,
        };
        machine.Builder.Start(ref machine);
        return machine.Builder.Task;
    }

    public int GetWorkerId() => workerId;

    public ReplicationOperation GetOperation() => operation;

    public CancellationToken GetCancellationToken() => cancellationToken;

    public DateTime GetStartTime() => startTime;

    public TimeSpan GetElapsed() => runStopwatch.Elapsed;

    public void SetCurrentLabel(string value) => currentLabel = value;

    /// <summary>
    /// The run's label, shown beside the stage.
    /// </summary>
    public string StatusText => currentLabel;

    public NameOptions GetPendingBatch() => pendingBatch;

    public void SetPendingBatch(NameOptions value) => pendingBatch = value;

    public void SetTransferredBytes(ulong value) => transferredBytes = value;

    public ReplicationTable[] GetTables() => tables;

    public void SetTables(ReplicationTable[] value) => tables = value ?? [];

    public int GetTableCount() => tables.Length;

    public ProgressStage GetCurrentStage() => currentStage;

    public void SetCurrentStage(ProgressStage value) => currentStage = value;

    public ProgressStage GetPreviousStage() => previousStage;

    public void SetPreviousStage(ProgressStage value) => previousStage = value;

    public StorageTemperature GetTemperature() => temperature;

    public void SetTemperature(StorageTemperature value) => temperature = value;

    /// <summary>
    /// The tables whose storage temperature is the run's current one: all of them while it is at
    /// its default, the cut-off tables while a cut-off stage has moved it.
    /// </summary>
    private IEnumerable<ReplicationTable> GetTablesForTemperature() =>
        GetTables().Where(table => table.GetStorageTemperature() == GetTemperature());

    /// <summary>
    /// The target database.
    /// </summary>
    public IDatabase GetDatabase() => metaContext.GetTargetDatabase();

    public IEngine GetEngine() => GetDatabase().Engine;

    public EngineType GetEngineType() => GetEngine().Type;

    public IDatabase[] GetSourceDatabases() => metaContext.GetDatabases();

    public IDatabase GetDatabaseByAlias(string alias) =>
        GetSourceDatabases().FirstOrDefault(database => database.Name.DatabaseAlias == alias);

    /// <summary>
    /// The source database that holds the table, found by its source name's alias; the first
    /// source when the name carries none.
    /// </summary>
    public IDatabase GetDatabaseForTable(ReplicationTable table) =>
        GetDatabaseByAlias(table.GetSourceName().DatabaseAlias) ?? metaContext.GetFirstDatabase();

    private static bool IsExpectExisting(ReplicationTable table) =>
        table.GetTableCreation() == TableCreation.ExpectExisting;

    /// <summary>
    /// Delta copies apply to target tables that already exist and keep their rows.
    /// </summary>
    private static bool IsDeltaOnExisting(ReplicationTable table) =>
        table.GetDataCopying() == DataCopying.Delta && IsExpectExisting(table);

    /// <summary>
    /// Load progress is counted in selected columns.
    /// </summary>
    private static int GetColumnCount(ReplicationTable table) => table.GetSelectedColumns().Length;

    /// <summary>
    /// Whether the user chose single-row inserts (the option behind GetMailerEnabled, which
    /// ReplicationSettings enables only for targets that support them).
    /// </summary>
    private bool CanUseSingleInserts() => replicationOptions.GetMailerEnabled();

    /// <summary>
    /// Hands every queued item to the workers and waits until each one handed on so far has
    /// finished. A finished item can queue a follow-up (a comparison its merge step), so the queue
    /// is looked at again while the count is not yet back to zero.
    /// </summary>
    private async Task FinishPendingWorkAsync()
    {
        while (true)
        {
            // A new completion source is made before anything is handed on, so a signal cannot be
            // missed; the count can already be zero when the dispatch returns.
            pendingWorkCompletion = new TaskCompletionSource(TaskCreationOptions.RunContinuationsAsynchronously);
            var items = connectivityQueue.ToArray();
            connectivityQueue.Clear();
            if (items.Length > 0)
                await dispatcher.ConnectivityOpened.Invoke(items);

            if (Volatile.Read(ref pendingWorkCount) == 0 && connectivityQueue.IsEmpty)
                return;

            await Task.WhenAny(pendingWorkCompletion.Task, Task.Delay(100, GetCancellationToken()));
            GetCancellationToken().ThrowIfCancellationRequested();
        }
    }

    /// <summary>
    /// The hooks that the comparison runners take: queue and drain through this loader, report to
    /// its data source and log.
    /// </summary>
    internal ExportOptions GetActionContext() => new()
    {
        Source = messageDispatcher,
        BatchSize = replicationOptions.GetBatchSize(),
        PageSize = databaseOptions.PageSize,
        CancellationToken = GetCancellationToken(),
        OnExportItem = EnqueueSourceAndTargetWork,
        OnImportItem = EnqueueSourceAndTargetWork,
        OnCompactItem = EnqueueSourceAndTargetWork,
        OnVerifyItem = EnqueueSourceAndTargetWork,
        DrainAsync = FinishPendingWorkAsync,
        ErrorLogger = LogFailure,
        InfoLogger = LogInfo,
    };

    /// <summary>
    /// Records a message about the table with the given position as a warning of the run.
    /// </summary>
    public void LogInfo(int? tableIndex, string message)
    {
        var record = new StatusRecord();
        record.SetSequenceNumber(GetWorkerId());
        record.SetTimeoutSeconds(tableIndex);
        record.Name = message;
        messageDispatcher.ForwardGfEvent(record);
    }

    /// <summary>
    /// Records a failure about the table with the given position as an error of the run.
    /// </summary>
    public void LogFailure(int? tableIndex, string message, Exception exception)
    {
        var record = new ExtendedStringRecord();
        record.SetSequenceNumber(GetWorkerId());
        record.SetTimeoutSeconds(tableIndex);
        record.Name = exception == null ? message : $"{message}{Environment.NewLine}{exception.Message}";
        record.SetDescription(exception?.StackTrace);
        messageDispatcher.ForwardVyEvent(record);
    }

    /// <summary>
    /// The stages of this run in order: connect and read the metadata, then the operation's own
    /// stages and the validation stages.
    /// </summary>
    private ProgressStage[] BuildProgressStages()
    {
        var builder = new StageBuilder { Owner = this, Stages = [] };
        builder.Stages.Add(ProgressStage.Connecting);
        if (builder.NeedsSchemaFetch())
            builder.Stages.Add(ProgressStage.ReadingMetadata);

        switch (GetOperation())
        {
            case ReplicationOperation.MetadataFetch:
                break;
            case ReplicationOperation.FetchDdl:
                builder.Stages.Add(ProgressStage.FetchingDdl);
                break;
            case ReplicationOperation.DataComparison or ReplicationOperation.ComparisonByRowVersion
                or ReplicationOperation.RowVersionComparison or ReplicationOperation.DataReplication
                or ReplicationOperation.ComparedDiffReplication or ReplicationOperation.ReplicationByRowVersion
                or ReplicationOperation.RowVersionReplication or ReplicationOperation.BiReplication
                or ReplicationOperation.ReplicateAndValidate or ReplicationOperation.SyncAndValidate:
                builder.AddCompareStages();
                builder.AddValidationStages();
                break;
            default:
                builder.AddDefaultStages();
                builder.AddValidationStages();
                break;
        }

        return builder.Stages.ToArray();
    }

    /// <summary>
    /// Runs the loader method of the current stage. Stages that have none here finish at once.
    /// </summary>
    private Task<ResultTuple> RunCurrentStageAsync() => GetCurrentStage() switch
    {
        ProgressStage.Connecting => ConnectAsync(),
        ProgressStage.Disconnecting => DisconnectWorkersAsync(),
        ProgressStage.ReadingMetadata => LoadMetadataAsync(),
        ProgressStage.ReadingTargetMetadata => ReadTargetMetadataAsync(),
        ProgressStage.TableRecordCount => CountRecordsAsync(),
        ProgressStage.Mapping => ProcessTablesAsync(GetDatabase(), GetTables(), null, false),
        ProgressStage.Deduplicating => RunDeduplicatedPlanAsync(),
        ProgressStage.ConversionPrepare => ExecuteEngineSpecificWork(),
        ProgressStage.CreatingSchemas => CreateSchemasForWorkItemsAsync(),
        ProgressStage.DroppingTables => CreateDropFkWorkItemsAsync(),
        ProgressStage.CreatingTables => StartConversionAsync(),
        ProgressStage.TruncatingTables => TruncateTablesAsync(),
        ProgressStage.DeltaCopyPreparation => PrepareDeltaCopyAsync(),
        ProgressStage.CutOffHot => ApplyCutOffFiltersAsync(),
        ProgressStage.CutOffWarm => PrepareLoadAsync(),
        ProgressStage.ExportData => CreateStreamDataIntoRemoteStorageWorkItemsAsync(),
        ProgressStage.Copying or ProgressStage.TransferData => CopyDataAsync(),
        ProgressStage.CreatingIndexes => CreateIndices(),
        ProgressStage.DropMySqlTempIndexes => CreateMySqlTempIndexDropWorkItemsAsync(),
        ProgressStage.CreatingSequences => CreateSequencesAsync(),
        ProgressStage.CreatingForeignKeys => SyncForeignKeysAsync(),
        ProgressStage.ConversionCleanup => CleanupConversionAsync(),
        ProgressStage.CompareData => CompareAllTablesAsync(),
        ProgressStage.FetchingDdl => DdlFetcher.FetchAllDdlAsync(GetSourceDatabases(), GetActionContext()),
        ProgressStage.DataValidationFetch => DataValidationRunner.RunComparisonAsync(metaContext, GetTables(), GetActionContext()),
        ProgressStage.DataValidationCompare => TableComparer.CompareTablesAsync(GetDatabase(), GetTables(), GetActionContext()),
        _ => ResultTuple.SuccessTask,
    };

    /// <summary>
    /// Counting records: the approximate table sizes first, then an exact count (RecordCountJobs)
    /// of each table that those left without a count, or that is filtered or partitioned.
    /// </summary>
    private async Task<ResultTuple> CountRecordsAsync()
    {
        var result = await InitializeTableCountsAsync();
        return result.Failed ? result : await RecordCountJobs.RunCountJobsAsync(GetTables(), GetPendingBatch(), GetActionContext());
    }

    /// <summary>
    /// The target starts the conversion (DatabaseImporter: its importers set up, ConversionStart
    /// with the run's tables) before its tables are created; not earlier, as the dropping stage
    /// would remove the tables that ConversionStart adds to the target.
    /// </summary>
    private async Task<ResultTuple> StartConversionAsync()
    {
        await DatabaseImporter.ImportAsync(GetDatabase(), GetTables(), GetActionContext());
        return await CreateTargetTablesAsync();
    }

    /// <summary>
    /// After the identity counters are reset, the target finishes the conversion (ConversionRunner:
    /// ConversionFinish with the run's label, its importers cleaned up).
    /// </summary>
    private async Task<ResultTuple> CleanupConversionAsync()
    {
        var result = await CreateResetIdentityCountersWorkItemsAsync();
        return result.Failed ? result : await ConversionRunner.FinishConversionAsync(GetSourceDatabases(), GetDatabase(), databaseOptions, GetActionContext());
    }

    /// <summary>
    /// Reports the finished stage with its result and time.
    /// </summary>
    private Task OnStageCompletedAsync(ResultTuple result) =>
        messageDispatcher.NotifyStageAfterAsync(new ProgressReport(GetCurrentStage(), result, stopwatch.Elapsed));

    /// <summary>
    /// Ends the run: the workers close their databases.
    /// </summary>
    private Task FinishAsync() => DisconnectAsync();

    /// <summary>
    /// Every worker opens the source and target databases: one Connect item goes to each. The
    /// project's target is connected too, so that its server version is known when mapping.
    /// </summary>
    private async Task<ResultTuple> ConnectAsync()
    {
        await GetDatabase().TryConnectAsync();
        var sources = GetSourceDatabases();
        var tableMap = new ConnInfoSet
        {
            TableNames = sources.Select(database => database.Name.DatabaseAlias).ToArray(),
            ConnInfos = sources.Select(database => database.Info).ToArray(),
            TargetConnection = GetDatabase().Info,
        };
        var workItem = new WorkItemState();
        workItem.SetWorkItemType(WorkItemType.Connect);
        workItem.Connection = GetPendingBatch();
        workItem.SetTableMap(tableMap);
        DispatchWork(workItem);
        await FinishPendingWorkAsync();
        return ResultTuple.Success;
    }

    private async Task<ResultTuple> DisconnectWorkersAsync()
    {
        var workItem = new WorkItemState();
        workItem.SetWorkItemType(WorkItemType.Disconnect);
        workItem.Connection = GetPendingBatch();
        DispatchWork(workItem);
        await FinishPendingWorkAsync();
        return ResultTuple.Success;
    }

    /// <summary>
    /// Empties the target tables whose rows are replaced (Everything or None) and that are
    /// expected to exist already.
    /// </summary>
    private async Task<ResultTuple> TruncateTablesAsync()
    {
        var names = GetTables()
            .Where(table => table.GetTableCreation() == TableCreation.ExpectExisting
                            && table.GetDataCopying() is DataCopying.Everything or DataCopying.None)
            .Select(table => table.GetTargetName());
        await TruncateDataLoadTablesAsync(names, false);
        return ResultTuple.Success;
    }

    /// <summary>
    /// Compares the tables into diff files in the project's working folder; replication runs then
    /// apply those differences to the target, comparison runs keep them.
    /// </summary>
    private async Task<ResultTuple> CompareAllTablesAsync()
    {
        await ReplicationJobs.RunComparisonAsync(metaContext, GetTables(), GetActionContext(), false, defaultComparisonOptions);
        if (GetOperation() is not (ReplicationOperation.DataComparison or ReplicationOperation.ComparisonByRowVersion
            or ReplicationOperation.RowVersionComparison))
            await CompareDataAsync(GetTables(), defaultComparisonOptions);
        return ResultTuple.Success;
    }

    /// <summary>
    /// Queues the data comparison of the tables with the given options.
    /// </summary>
    private Task CompareDataAsync(IEnumerable<ReplicationTable> tablesToCompare, DataComparisonOptions options) =>
        new ComparisonContext { Owner = this, Options = options }.CompareTablesAsync(tablesToCompare, false);
    /// <summary>
    /// A table to create and the name it gets on the target.
    /// </summary>
    private struct NameOwnerPair
    {
        public ReplicationTable Owner;
        public QualifiedName Name;
    }

    private sealed class ColumnBinding
    {
        public ColumnDefinition Column;

        /// <summary>
        /// True when the foreign key uses this column as one of its own columns.
        /// </summary>
        internal bool ReferencesColumn(global::ForeignKeyDefinition foreignKey) =>
            foreignKey.SourceColumns.AsSpan().Contains(Column.SourceColumn2.Name);
    }

    private sealed class AliasPredicate
    {
        public string ColumnName;

        internal bool MatchesColumn(ColumnDefinition column) => column.GetColumnName() == ColumnName;
    }

    private sealed class TableWorkItemMatcher
    {
        public ReplicationTable Table;

        internal bool MatchesTable(WorkItemState item) => item.GetQualifiedName() == Table.GetSourceName();
    }

    private sealed class IndexTableContext
    {
        public MetadataLoader Owner;
    }
    private sealed partial class ComparisonGroup
    {
        public ReplicationTable Table;
    }
}
