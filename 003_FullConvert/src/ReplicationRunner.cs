/*
 * Coordinates one replication run around a ReplicationPlanner. The constructor wraps the incoming
 * work item handlers so each batch passes through ProcessWorkersAsync into the JobTracker, opens
 * the run's log files and fixes the table order. RunAsync then executes the planner and builds,
 * prints and submits the report. While the planner runs, callbacks on this class receive schema
 * metadata, table sizes, work item statuses, errors and warnings, and fold them into the project
 * model, the per-table configs and concurrent dictionaries. OnStageCompleted folds completed work
 * item statistics into the table configs and adds stage durations to an internal report, which
 * FinishReport copies into the final report. Loggers are opened in the constructor and disposed
 * after the summary is written, so log writes after that point are skipped.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using MetaAdapter;
using MetaAdapter.Base.Model;
using ReplicationEngine;
using Serilog.Core;
using Util;
using Util.Extensions;
using Util.Json;
using WorkItems = ReplicationEngine.WorkItems;

#nullable enable

/// <summary>
/// The current state of a table copying operation.
/// </summary>
/// <remarks>
/// This class holds the shared state of a single copy run.
/// This class will also write the encountered warnings and errors to the log files.
/// </remarks>
public sealed class ReplicationRunner
{
    /// <summary>
    /// Executes the run and owns its start time, stage, queue and context; many methods here only
    /// delegate to it.
    /// </summary>
    private readonly ReplicationPlanner _planner;
    private readonly ErrorReporter _errorReporter;
    private readonly ReplicationProject3 _project;
    private readonly ReplicationOperation _operation;
    private readonly ConversionRequest _request;
    /// <summary>
    /// Changed only by StartPhase, which copies the planner's current stage.
    /// </summary>
    private ProgressStage _progressStage;
    /// <summary>
    /// Selected tables ordered by retry count. The table index carried by work items, errors and
    /// warnings is a position in this array, so its order must not change after construction.
    /// </summary>
    private readonly TableReplicationConfig[] _tables;
    /// <summary>
    /// Parallel to _tables: position i holds the name of _tables[i], which lets FindTableName
    /// resolve an index without touching the configs.
    /// </summary>
    private readonly Meta.QualifiedName[] _tableNames;
    /// <summary>
    /// Incremented only by RecordError.
    /// </summary>
    private int _errorCount;
    /// <summary>
    /// These six loggers are null for debug operations, which skip InitializeLoggers' work, and
    /// after DisposeLoggers. Every write goes through a null-conditional call, so a missing logger
    /// silently drops the line.
    /// </summary>
    private Logger? _screenLogger;
    private Logger? _errorLogger;
    private Logger? _warningLogger;
    private Logger? _progressLogger;
    private Logger? _historyLogger;
    private Logger? _jsonLogger;
    /// <summary>
    /// Run-wide counters, changed only through Interlocked.Add in AddRunRecordsProcessed and
    /// AddRunBytesProcessed.
    /// </summary>
    private long _runRecordsProcessed;
    private long _runBytesProcessed;
    private string? _runTag;
    /// <summary>
    /// Internal accumulator for stage durations only. OnStageCompleted adds to it, and FinishReport
    /// copies its copy, load and write times into the report that CreateReport made.
    /// </summary>
    private readonly ReplicationReport _report = new ReplicationReport();
    /// <summary>
    /// Holds the queued, running and completed work items of the current phase; StartPhase and
    /// ResetEngine clear it.
    /// </summary>
    private readonly JobTracker _jobTracker = new JobTracker();
    /// <summary>
    /// Maps each selected table name to its retry count. This is not the table's array position.
    /// </summary>
    private readonly Dictionary<Meta.QualifiedName, int> _tableIndexes = new Dictionary<Meta.QualifiedName, int>();
    /// <summary>
    /// Used as a concurrent set of table names marked for drop; every value is null.
    /// </summary>
    private readonly ConcurrentDictionary<Meta.QualifiedName, object?> _droppedTables = new ConcurrentDictionary<Meta.QualifiedName, object?>();
    /// <summary>
    /// First table hash result per table; TryAdd ignores later results for the same name.
    /// </summary>
    private readonly ConcurrentDictionary<Meta.QualifiedName, long?> _tableHashes = new ConcurrentDictionary<Meta.QualifiedName, long?>();
    /// <summary>
    /// Per table, a two-element array holding the record count and then the pending count from a
    /// record count validation.
    /// </summary>
    private readonly ConcurrentDictionary<Meta.QualifiedName, long?[]> _recordCounts = new ConcurrentDictionary<Meta.QualifiedName, long?[]>();
    /// <summary>
    /// Error messages per table, filled by AddMessage for errors. Run-level errors are stored under
    /// QualifiedName.Empty.
    /// </summary>
    private readonly ConcurrentDictionary<Meta.QualifiedName, MessageCollection> _attentionRequired = new ConcurrentDictionary<Meta.QualifiedName, MessageCollection>();
    /// <summary>
    /// Warning messages per table, filled by AddMessage for warnings, with run-level ones under
    /// QualifiedName.Empty.
    /// </summary>
    private readonly ConcurrentDictionary<Meta.QualifiedName, MessageCollection> _infos = new ConcurrentDictionary<Meta.QualifiedName, MessageCollection>();
    /// <summary>
    /// Holds table indexes, not work item ids. Each index is added once, however many errors its
    /// table reports.
    /// </summary>
    private readonly HashSet<int> _failedWorkItemIds = new HashSet<int>();
    /// <summary>
    /// Mirror of everything WriteLine sends to the console during the run.
    /// </summary>
    private readonly StringBuilder _outputBuffer = new StringBuilder(4096);
    /// <summary>
    /// Next unreserved sequence number. Starting at 1 makes the first reserved range begin at 1.
    /// </summary>
    private ulong _sequence = 1ul;

    /// <summary>
    /// The order of steps matters. WrapHandlers must set PreBatchHandler and PostBatchHandler
    /// before the planner can call ProcessWorkersAsync. InitializeLoggers reads the planner's start
    /// time, so it runs after _planner is assigned. _tables comes from the planner, and _tableNames
    /// and _tableIndexes come from _tables.
    /// </summary>
    public ReplicationRunner(
        int                  partitions,
        ReplicationProject3  project,
        ReplicationOperation replicationOperation,
        ConversionRequest    request,
        WorkItemHandlers     handlers,
        ErrorReporter        errorReporter,
        CancellationToken    cancel)
    {
        _project = project;
        _operation = replicationOperation;
        _request = request;
        _errorReporter = errorReporter;

        // The planner receives the wrapped handlers, so its first batch handler is
        // ProcessWorkersAsync rather than the caller's.
        WorkItemHandlers wrappedHandlers = WrapHandlers(handlers);
        var planner = new ReplicationPlanner(partitions, request, GetProject(), GetOperation(), wrappedHandlers, errorReporter, cancel);
        planner.SetCurrentLabel(request.GetLabel());
        planner.SetStorage(request.GetStorage());
        // The run's tables as the request selects them, numbered from 0 (the index that work
        // items and messages carry); comparisons and syncs first resolve every table's key.
        // Only a recovery run waits on anything here, and the handler answers at once.
        planner.PrepareTablesAsync(
                replicationOperation is not (ReplicationOperation.Conversion or ReplicationOperation.MetadataFetch or ReplicationOperation.FetchDdl),
                request.GetTablesSelected(), request.GetTableSelection())
            .GetAwaiter().GetResult();
        _planner = planner;

        // Needs _planner assigned, because log file names are dated with GetStartedAt.
        InitializeLoggers(GetProject().GetProjectSettings());

        // OrderBy is a stable sort, so tables with equal retry counts keep the order the planner
        // returned.
        _tables = _planner.GetTables().OrderBy(x => x.GetRetryCount()).ToArray();
        _tableNames = GetSelectedTables().Select(x => x.Name).ToArray();

        // Dictionary.Add throws ArgumentException if two selected tables share a name, so
        // duplicate names fail construction.
        foreach (TableReplicationConfig table in GetSelectedTables())
        {
            GetTableIndexes().Add(table.Name, table.GetRetryCount());
        }
    }

    public ReplicationProject3 GetProject() => _project;

    public ReplicationOperation GetOperation() => _operation;

    public ConversionRequest GetRunRequest() => _request;

    public int GetEngineIdentifier() => _planner.GetRunNumber();

    /// <summary>
    /// The main method of this object.
    /// This runs the whole job and writes the run summary at the end.
    /// </summary>
    public async Task<ResultTuple> RunAsync()
    {
        // Paired with RunFinished in the finally block, so the state log closes even when the
        // handler, planner or submit throws.
        Util.Diagnostics.StateLog.RunStarted();

        try
        {
            Stopwatch stopwatch = Stopwatch.StartNew();
            // Created before execution, so the report's run id, start time and telemetry exist
            // before any work starts.
            ReplicationReport report = CreateReport();

            // With no RunHandler the run proceeds as a success. A handler result that is not Ok
            // skips the planner, but the report is still finished and submitted with that result.
            Util.Result handlerResult = RunHandler?.Invoke(GetRunRequest()) ?? (Util.Result)ResultTuple.Success;
            ResultTuple result = (ResultTuple)handlerResult;

            if (result.Ok)
            {
                result = await _planner.ExecuteAsync();
                // Runs only when the planner ran. It clears the tracker and the planner queue
                // before the report reads the tracker's peak running count.
                ResetEngine();
            }

            // FinishReport also disposes the loggers, so any later log writes in this run are
            // dropped.
            FinishReport(stopwatch, report, result);

            // The delay request carries the report's outcome and the project's auxiliary state,
            // which CreateReport set to the same report. Its elapsed time includes the time spent
            // writing the summaries.
            var request = new DelayRequest();
            request.SetRunNumber(GetEngineIdentifier());
            request.SetOperation(GetOperation());
            request.SetOutcome(report.GetRunOutcome());
            request.SetProjectState(GetProject().GetAuxiliaryState().ToJson(null));
            request.SetElapsed(stopwatch.Elapsed);

            await _errorReporter.HandleDelayAsync(request);

            return result;
        }
        finally
        {
            Util.Diagnostics.StateLog.RunFinished();
        }
    }

    /// <summary>
    /// gets the stage within the current run that the copy operation is in.
    /// </summary>
    /// <value>
    /// The current progress stage.
    /// </value>
    public ProgressStage GetProgressStage() => _progressStage;

    private void SetProgressStage(ProgressStage value) => _progressStage = value;

    /// <summary>
    /// Set from the planner's StatusText in StartPhase, and printed by WriteStartHeader.
    /// </summary>
    public string? CurrentPhase { get; private set; }

    /// <summary>
    /// The sum of RecordsRun over the selected tables, rebuilt by RecalculateTotals after the
    /// Mapping, DataValidationFetch and CompareData stages. A null RecordsRun counts as zero.
    /// </summary>
    public long RecordsTotal { get; private set; }

    public long BytesTotal { get; private set; }

    /// <summary>
    /// Starts a new phase and writes its header.
    /// </summary>
    /// <param name="progress">The progress message.</param>
    public void StartPhase(StageHolder progress)
    {
        // Clears the tracker at the start of each phase. OnStageCompleted then aggregates
        // completed items from it, so each phase's aggregation reads that phase's work.
        ResetWorkItems();
        SetProgressStage(_planner.GetStage());
        CurrentPhase = _planner.StatusText;

        // Writes the time and phase without a newline; WriteStageResult completes the same console
        // line.
        WriteStartHeader(progress);
    }

    /// <summary>
    /// The first switch folds the statistics of completed work items into the table configs,
    /// choosing copy or comparison aggregation by stage. The second switch adds the stage's elapsed
    /// time to one accumulated duration. For example, a Copying stage of 2 minutes followed by an
    /// ExportData stage of 1 minute gives a DataCopyTime of 3 minutes. Stages matched by neither
    /// switch are only printed.
    /// </summary>
    public void OnStageCompleted(ProgressReport progress)
    {
        switch (progress.GetStage())
        {
            case ProgressStage.Mapping:
                RecalculateTotals();
                break;

            case ProgressStage.Copying:
                // Copy stats first, then comparison stats read as source stats, without clearing
                // task data.
                AggregateCopyStats();
                AggregateComparisonStats(readFromLocalMetadata: true, clearTaskData: false);
                break;

            // A case with an or pattern matches either stage.
            case ProgressStage.IntermediateRemapping or ProgressStage.ExportData:
                AggregateCopyStats();
                break;

            case ProgressStage.DataValidationFetch or ProgressStage.CompareData:
                AggregateComparisonStats(readFromLocalMetadata: true, clearTaskData: false);
                RecalculateTotals();
                break;

            case ProgressStage.SynchronizeData:
                // readFromLocalMetadata false stores the aggregated stats as target stats rather
                // than source stats.
                AggregateComparisonStats(readFromLocalMetadata: false, clearTaskData: false);
                break;

            case ProgressStage.RestartFailedLoadRunTasks:
                // Source-side comparison stats are rebuilt before copy stats for restarted load
                // tasks.
                AggregateComparisonStats(readFromLocalMetadata: true, clearTaskData: true);
                AggregateCopyStats();
                break;
        }

        // DataValidationFetch and stages outside these cases add no time to the report.
        switch (progress.GetStage())
        {
            case ProgressStage.IntermediateRemapping or ProgressStage.Copying
                or ProgressStage.ExportData:
                _report.DataCopyTime += progress.GetElapsed();
                break;

            case ProgressStage.CompareData:
                _report.SetLoadTime(_report.GetLoadTime() + progress.GetElapsed());
                break;

            case ProgressStage.SynchronizeData:
                _report.SetWriteTime(_report.GetWriteTime() + progress.GetElapsed());
                break;
        }

        // Printed after aggregation and timing, so the console line follows the updated state.
        WriteStageResult(progress);
    }

    public JobTracker GetWorkItems() => _jobTracker;

    public void ReleaseWorker(WorkItem2 worker)
    {
        // Puts the worker back into the tracker's queue.
        GetWorkItems().Enqueue(worker);
    }

    public void ResetWorkItems()
    {
        GetWorkItems().Reset();
    }

    /// <summary>
    /// Splits the workers into chunks of 100. For each chunk it awaits PreBatchHandler, enqueues
    /// every worker into the tracker, then awaits PostBatchHandler. For example, 250 workers give
    /// the batches [0,100), [100,200) and [200,250); Math.Min trims the last batch. An empty array
    /// runs no batch, and neither handler is called.
    /// </summary>
    private async Task ProcessWorkersAsync((WorkItem2 Worker, WorkerConnectivity Connection)[] workers)
    {
        const int chunk = 100;

        for (int i = 0; i < workers.Length; i += chunk)
        {
            int end   = Math.Min(i + chunk, workers.Length);
            // The range operator copies the slice into a new array, so the handlers see only this
            // batch.
            var batch = workers[i..end];
            await PreBatchHandler(batch);
            batch.ForEachParallel(EnqueueWorker);
            await PostBatchHandler(batch);
        }
    }

    /// <summary>
    /// Stores the caller's FallbackBatchHandler as the pre-batch step and BatchHandler as the
    /// post-batch step. It returns handlers whose batch handler is ProcessWorkersAsync, so every
    /// batch the planner dispatches is enqueued into this runner's tracker between those two steps.
    /// The fallback handler, item handler and concurrency limit are passed through unchanged.
    /// </summary>
    private WorkItemHandlers WrapHandlers(WorkItemHandlers incomingHandlers)
    {
        PreBatchHandler = incomingHandlers.FallbackBatchHandler;
        PostBatchHandler = incomingHandlers.BatchHandler;

        return new WorkItemHandlers(ProcessWorkersAsync, incomingHandlers.FallbackBatchHandler, incomingHandlers.GetItemHandler(), incomingHandlers.GetConcurrencyLimit());
    }

    /// <summary>
    /// Initialised with null! because WrapHandlers assigns both properties in the constructor
    /// before the planner can call ProcessWorkersAsync.
    /// </summary>
    private Func<(WorkItem2 Worker, WorkerConnectivity Connection)[], Task> PreBatchHandler { get; set; } = null!;

    private Func<(WorkItem2 Worker, WorkerConnectivity Connection)[], Task> PostBatchHandler { get; set; } = null!;

    public TableReplicationConfig[] GetSelectedTables() => _tables;

    public Meta.QualifiedName[] GetTableNames() => _tableNames;

    public Dictionary<Meta.QualifiedName, int> GetTableIndexes() => _tableIndexes;

    /// <summary>
    /// Returns null for a null index, since lifted comparisons with null are false, and for
    /// out-of-range values. For example, with 3 selected tables, index 3 or -1 gives null and index
    /// 2 gives the last table.
    /// </summary>
    private TableReplicationConfig? FindTableConfig(int? index)
    {
        return index >= 0
                   && index < GetSelectedTables().Length
                   ? GetSelectedTables()[index.Value]
                   : null;
    }

    /// <summary>
    /// Same bounds rules as FindTableConfig, applied to the names array.
    /// </summary>
    private Meta.QualifiedName? FindTableName(int? index)
    {
        return index >= 0
                   && index < GetTableNames().Length
                   ? GetTableNames()[index.Value]
                   : null;
    }

    /// <summary>
    /// Taken from the planner's table count, not from the length of _tables.
    /// </summary>
    public int GetWorkerTotal() => _planner.GetTableCount();

    /// <summary>
    /// The number of job groups with any completed work items.
    /// </summary>
    public int CountDistinctSlices() => GetWorkItems().GetCompletedByParent(null).DistinctBy(x => x.GetJobGroupId()).Where(x => x.GetJobGroupId().HasValue).Count();

    /// <summary>
    /// The number of job groups that have been started.
    /// </summary>
    public int CountDistinctPartitions() => GetWorkItems().GetRunning().Where(x => x.Value.IsStarted()).DistinctBy(x => x.Value.GetJobGroupId()).Count();

    public void RemoveWorkItem(int workItemId) => GetWorkItems().Start(workItemId);

    /// <summary>
    /// For a run that was not cancelled, marks the item finished in the tracker and starts
    /// follow-up work. Finished exports and streams into remote storage schedule imports, and a
    /// finished comparison group starts sanitizing. OnWorkerCompleted is called on every path,
    /// including cancelled runs and unknown ids, so the planner counts each completion once.
    /// </summary>
    public async Task HandleWorkItemAsync(int workItemId, ResultTuple runResult)
    {
        if (!runResult.Cancelled)
        {
            // Finish returns null for an id the tracker does not hold, and then no follow-up work
            // is scheduled.
            var workItem = GetWorkItems().Finish(workItemId);

            if (workItem != null)
            {
                switch (workItem.Definition.Type)
                {
                    case WorkItems.WorkItemType.ExportData or WorkItems.WorkItemType.StreamDataIntoRemoteStorage:
                    {
                        // Imports are scheduled only when the primary database imports. A slice
                        // that produced data is imported at once. A slice without data schedules
                        // an import only once its job group is idle; for example, for a group of
                        // three slices, the empty one imports only after the other two have
                        // finished.
                        if (GetProject().GetPrimaryDatabase().ShouldImport
                            && (workItem.Definition.HasData() || GetWorkItems().IsGroupIdle(workItem.GetJobGroupId())))
                        {
                            await ScheduleImportAsync(workItem);
                        }

                        break;
                    }

                    // The when guard makes a comparison wait for its whole group. While other
                    // slices still run, the switch matches nothing and no sanitize task starts.
                    // A table compared in one piece has no group and no slice files to merge.
                    case WorkItems.WorkItemType.CompareData when workItem.GetJobGroupId() != null && GetWorkItems().IsGroupIdle(workItem.GetJobGroupId()):
                    {
                        await SanitizeAsync(workItem);

                        break;
                    }
                }
            }
        }

        _planner.OnWorkerCompleted();
    }

    /// <summary>
    /// Picks the primary database for target notices and the named database otherwise. Each section
    /// replaces one part of that model: it is cleared first, and a null list leaves it empty. An
    /// unknown section throws SwitchExpressionException.
    /// </summary>
    public void ApplyMetadata(ChangeNotice notice)
    {
        Meta.Database database = notice.IsTarget
                                     ? (Meta.Database)GetProject().GetPrimaryDatabase()
                                     : (Meta.Database)GetProject().GetDatabase(notice.GetDatabaseName());

        // A local factory handed to FromModel so columns are created for this database's engine.
        Meta.Model.TableColumn CreateColumn() => MetaAdapter.Creator.NewColumn(database.Engine, StringResources.GetString(-1029273801));

        switch (notice.GetSection())
        {
            case WorkItems.Metadata.MetadataSection.Schemas:
                database.ClearSchemas();
                // Schemas are replaced by the names carried in the notice.
                database.AddSchemas(notice.GetSchemas()?.Select(x => x.Name));
                return;

            case WorkItems.Metadata.MetadataSection.UserDataTypes:
            {
                database.ClearUserDataTypes();
                UserDataTypeModel[]? models = notice.GetUserDataTypes();
                if (models == null)
                {
                    return;
                }

                // Each model is converted to the model type by cast before it is added.
                ReadOnlySpanExtensions.ForEach<UserDataTypeModel>(models, x => database.AddUserDataType((Meta.Model.UserDataType)x));
                return;
            }

            case WorkItems.Metadata.MetadataSection.Sequences:
            {
                database.SequencesClear();
                SequenceModel[]? models = notice.GetSequences();
                if (models == null)
                {
                    return;
                }

                ReadOnlySpanExtensions.ForEach<SequenceModel>(models, x => database.SequenceAdd(x.FromModel(database.Engine.Type)));
                return;
            }

            // Rebuilds only the table list and keeps existing table objects. GetOrAddTable runs
            // before ClearTables, so tables already known keep their columns and other details;
            // clearing first would lose them. Tables missing from the notice are dropped, and each
            // kept table takes the notice's file path. A null or empty list clears all tables.
            case WorkItems.Metadata.MetadataSection.TableNames:
            {
                TableModel[]? models = notice.GetTables();
                if (models != null && models.Length != 0)
                {
                    var tables = new List<Meta.Model.Table>();
                    ReadOnlySpanExtensions.ForEach<TableModel>(notice.GetTables(), model =>
                    {
                        Meta.Model.Table table = database.GetOrAddTable((Meta.QualifiedName)model.Name);
                        table.Name.FilePath = model.Name.FilePath;
                        tables.Add(table);
                    });
                    database.ClearTables();
                    tables.ForEach(database.AddTable);
                    return;
                }

                database.ClearTables();
                return;
            }

            // Full rebuild: every table is recreated from its model, with columns made by
            // CreateColumn.
            case WorkItems.Metadata.MetadataSection.Tables:
            {
                database.ClearTables();
                TableModel[]? models = notice.GetTables();
                if (models == null)
                {
                    return;
                }

                ReadOnlySpanExtensions.ForEach<TableModel>(models, x => database.AddTable(x.FromModel(database, CreateColumn)));
                return;
            }

            case WorkItems.Metadata.MetadataSection.IndexInfos:
            {
                database.IndexInfos.Clear();
                IndexInfoModel[]? models = notice.GetIndexInfos();
                if (models == null)
                {
                    return;
                }

                ReadOnlySpanExtensions.ForEach<IndexInfoModel>(models, x => database.IndexInfos.Add((Meta.TableIndexInfo)x));
                return;
            }

            case WorkItems.Metadata.MetadataSection.FkInfos:
            {
                database.FkInfos.Clear();
                FkInfoModel[]? models = notice.GetFkInfos();
                if (models == null)
                {
                    return;
                }

                ReadOnlySpanExtensions.ForEach<FkInfoModel>(models, x => database.FkInfos.Add((Meta.TableFkInfo)x));
                return;
            }

            // Expects at least one table in the notice and uses only the first. A null array would
            // throw NullReferenceException and an empty one IndexOutOfRangeException. The table is
            // removed by name and added again, so its new definition replaces the old one.
            case WorkItems.Metadata.MetadataSection.SingleTable or WorkItems.Metadata.MetadataSection.SingleTableTarget:
            {
                Meta.Model.Table? table = notice.GetTables()[0].FromModel(database, CreateColumn);
                if (table != null)
                {
                    database.RemoveTable(table.Name);
                    database.AddTable(table);
                }

                return;
            }

            case WorkItems.Metadata.MetadataSection.IncrementsFromTriggers:
            {
                IncrementInfo info = notice.GetIncrementInfo();
                // A missing table or column leaves the model unchanged.
                Meta.Model.TableColumn? column = database.FindTable(info.GetTableName())?.FindColumn(info.GetColumnName());
                if (column != null)
                {
                    column.Incrementing = true;
                }

                return;
            }

            case WorkItems.Metadata.MetadataSection.DistributionPolicies:
            {
                // The constraint name and columns are applied only when the table exists in the
                // model.
                IndexDefinition policy = notice.GetDistributionPolicy();
                Meta.Model.Table? table = database.FindTable(policy.GetTableName());
                if (table != null)
                {
                    table.DistributionPolicy = policy.GetConstraintName();
                    table.HashDistributionColumns = policy.GetColumns();
                }

                return;
            }

            default:
                throw new SwitchExpressionException(notice.GetSection());
        }
    }

    public void ApplyTableSizes(Meta.TableSizeInformation[] sizes)
    {
        // Sorting by name and then partition makes a table's first partition arrive before its
        // higher ones; the default comparer also places a null partition first. For example,
        // partitions 1, 2 and 3 with 100, 50 and 25 rows give Records of 100, then 150, then 175.
        foreach (Meta.TableSizeInformation size in sizes.OrderBy(x => x.Name).ThenBy(x => x.Partition))
        {
            Meta.QualifiedName name         = size.Name;
            long?              bytes        = size.Bytes;
            long?              records      = size.RecordCount;
            int?               partition    = size.Partition;
            string             distribution = size.Distribution;

            TableReplicationConfig? config = GetProject().FindTable(name);
            if (config != null)
            {
                TableStatistics options = config.GetTableOptions();
                // The distribution description is recorded only in the FullConvert application.
                if (Helper.AppName == AppName.FullConvert)
                {
                    options.DistributionDescription = distribution;
                }

                // A null, 0 or 1 partition overwrites the totals, which drops values from an
                // earlier run. Higher partitions add to the totals.
                bool isSinglePartition = !partition.HasValue || partition.GetValueOrDefault() < 2;
                if (isSinglePartition)
                {
                    options.Records = records;
                    options.Bytes = bytes;
                }
                else
                {
                    options.Records = Util.Helpers.MathSimple.AddNullable(options.Records, records);
                    options.Bytes = Util.Helpers.MathSimple.AddNullable(options.Bytes, bytes);
                }

                // RecordsRun restarts from the size figures, so later row counts and stats build
                // on them.
                options.RecordsRun = options.Records;
            }

            Meta.Model.Table? table = GetProject().FindDatabase(name.DatabaseAlias)?.FindTable(name);
            if (table != null)
            {
                // The model table takes the config's running totals. When no config exists, both
                // become null.
                table.Records = config?.GetTableOptions().Records;
                table.Bytes = config?.GetTableOptions().Bytes;

                if (table.Partitioning != null)
                {
                    // Sizes are cleared only for partitions 0 or 1. A null partition compares
                    // false here, so it keeps earlier sizes but is stored as partition 1.
                    if (partition <= 1)
                    {
                        table.Partitioning.ClearSizes();
                    }

                    table.Partitioning.AddOrUpdateSize(new Meta.Partitioning.PartitionSize(partition ?? 1, records, bytes));
                }
            }
        }
    }

    /// <summary>
    /// Uses the same rule as ApplyTableSizes: partition 1 or lower sets RecordsRun and higher
    /// partitions add to it. If RecordsRun is still null, the lifted addition keeps it null.
    /// Unknown tables are ignored.
    /// </summary>
    public Task ApplyRowCount(MappingSpec spec)
    {
        TableReplicationConfig? config = GetProject().FindTable(spec.GetTableName());
        if (config != null)
        {
            if (spec.GetPartition() <= 1)
            {
                config.GetTableOptions().RecordsRun = spec.RecordCount;
            }
            else
            {
                config.GetTableOptions().RecordsRun += spec.RecordCount;
            }
        }

        return Task.CompletedTask;
    }

    public Task ApplyWhereClauses(ObjectReference reference)
    {
        // The table is looked up without a null check, so the reference must name a configured
        // table.
        TableReplicationConfig config = GetProject().FindTable((Meta.QualifiedName)reference.GetQualifiedName());
        // The value from GetSchema is merged into the source filter and Alias into the target
        // filter, each on top of the value earlier calls left there.
        config.MergedSourceWhere = Helper.MergeWhereClauses(config.MergedSourceWhere, reference.GetSchema());
        config.MergedTargetWhere = Helper.MergeWhereClauses(config.MergedTargetWhere, reference.Alias);

        return Task.CompletedTask;
    }

    public Task SetTableStatus(Meta.QualifiedName name, TableCreationStatus status)
    {
        // The table is looked up without a null check, so the name must belong to a configured
        // table.
        GetProject().FindTable(name).Status.SetTableStatus(status);

        return Task.CompletedTask;
    }

    private ConcurrentDictionary<Meta.QualifiedName, object?> GetDroppedTables() => _droppedTables;

    public Task<bool> IsTableMarkedForDrop(Meta.QualifiedName name)
    {
        // Reports whether MarkTableForDrop has recorded this name; the concurrent dictionary
        // allows calls from parallel workers.
        return Task.FromResult(GetDroppedTables().ContainsKey(name));
    }

    public Task MarkTableForDrop(Meta.QualifiedName name)
    {
        // TryAdd ignores a repeated mark for the same name.
        GetDroppedTables().TryAdd(name, null);
        TableReplicationConfig? config = GetProject().FindTable(name);
        // Removes the table's target-side definition from the primary database model. When no
        // config exists, RemoveTable receives null.
        GetProject().GetPrimaryDatabase().RemoveTable(config?.TargetName);

        return Task.CompletedTask;
    }

    /// <summary>
    /// Only databases that implement IParsingDatabase take DDL; others are skipped. Each supported
    /// type clears its list and refills it by casting the models, and other DDL types change
    /// nothing.
    /// </summary>
    public Task ApplyDdl(ValidationRequest request)
    {
        Meta.Interfaces.IParsingDatabase? database = request.IsTarget
                                                         ? GetProject().GetPrimaryDatabase() as Meta.Interfaces.IParsingDatabase
                                                         : GetProject().GetDatabase(request.GetDatabaseName()) as Meta.Interfaces.IParsingDatabase;

        if (database != null)
        {
            switch (request.GetDdlType())
            {
                case WorkItems.Metadata.DdlType.Views:
                    database.ClearViews();
                    ReadOnlySpanExtensions.ForEach<ViewModel>(request.GetViews(), x => database.AddView((Meta.Model.View)x));
                    break;

                case WorkItems.Metadata.DdlType.Procedures:
                    database.ClearProcedures();
                    ReadOnlySpanExtensions.ForEach<ProcedureModel>(request.GetProcedures(), x => database.AddProcedure((Meta.Model.Procedure)x));
                    break;

                case WorkItems.Metadata.DdlType.Functions:
                    database.ClearFunctions();
                    ReadOnlySpanExtensions.ForEach<FunctionModel>(request.GetFunctions(), x => database.AddFunction((Meta.Model.Function)x));
                    break;
            }
        }

        return Task.CompletedTask;
    }

    /// <summary>
    /// Applies the status of a work item and updates the totals of its job group.
    /// </summary>
    /// <param name="status">The status of the work item.</param>
    public void UpdateWorkItemStats(TransferStatus status)
    {
        // Statuses for ids the tracker does not hold are ignored.
        var workItem = GetWorkItems().FindById(status.WorkItemId);
        if (workItem == null)
        {
            return;
        }

        workItem.ApplyStatus(status);
        // After the slice's status is applied, its group's parent totals are recomputed.
        AggregateGroupStats(workItem.IsGroupMember(), status.IdJobGroup);
    }

    /// <summary>
    /// Same flow as UpdateWorkItemStats but with TableStats, so the group's equal, added, changed
    /// and deleted counts are refreshed as well.
    /// </summary>
    public void UpdateWorkItemDetailedStats(TableStats stats)
    {
        var workItem = GetWorkItems().FindById(stats.WorkItemId);
        if (workItem == null)
        {
            return;
        }

        workItem.ApplyStatus(stats);
        AggregateGroupStats(workItem.IsGroupMember(), stats.IdJobGroup);
    }

    /// <summary>
    /// Recomputes a group parent's totals from scratch on every call by summing all related items
    /// that have progress stats. A repeated status for one slice therefore never double counts. For
    /// example, slices reporting 100 and 250 records give the parent 350. Items outside a group, or
    /// with no group id, no parent or no parent stats, leave everything unchanged.
    /// </summary>
    private void AggregateGroupStats(bool isGroupMember, int? jobGroupId)
    {
        if (!isGroupMember || jobGroupId == null)
        {
            return;
        }

        var parentItem = GetWorkItems().FindFirstByParent(jobGroupId);

        if (parentItem == null)
        {
            return;
        }

        var slices = GetWorkItems().GetRelated(parentItem.GetJobGroupId()).Where(x => x.GetProgressStats() != null).ToArray();

        var pt = parentItem.GetProgressStats();
        if (pt == null)
        {
            return;
        }

        pt.RecordsProcessed = slices.Sum(x => x.GetProgressStats()!.RecordsProcessed);
        pt.BytesProcessed = slices.Sum(x => x.GetProgressStats()!.BytesProcessed);
        // The parent's time is its own timer, not a sum of slice times.
        pt.TimeTotalMs = parentItem.Timer.ElapsedMilliseconds;

        // Counts every related item, including those that have not reported stats yet.
        pt.SlicesStarted = GetWorkItems().CountRelated(parentItem.GetJobGroupId());

        // Comparison counters are summed only when the parent's stats are TableStats.
        if (pt is TableStats ss)
        {
            ss.EqualRecords = slices.Sum(x => x.GetTableStats().EqualRecords);
            ss.AddedRecords = slices.Sum(x => x.GetTableStats().AddedRecords);
            ss.ChangedRecords = slices.Sum(x => x.GetTableStats().ChangedRecords);
            ss.DeletedRecords = slices.Sum(x => x.GetTableStats().DeletedRecords);
        }
    }

    /// <summary>
    /// Records the result of a table hash or record count validation.
    /// </summary>
    /// <param name="comparison">The validation result of a table.</param>
    public Task RecordValidationCount(TableComparison comparison)
    {
        // Each validation type has its own dictionary. TryAdd keeps the first result per table,
        // and other validation types are ignored.
        if (comparison.GetDataValidation() == ReplicationEngine.Options.DataValidation.TableHash)
        {
            _tableHashes.TryAdd(comparison.GetQualifiedName(), comparison.RecordCount);
        }

        if (comparison.GetDataValidation() == ReplicationEngine.Options.DataValidation.RecordCount)
        {
            // Stored as [record count, pending count] for ApplyResults.
            _recordCounts.TryAdd(comparison.GetQualifiedName(), new long?[] {comparison.RecordCount, comparison.GetPendingCount()});
        }

        return Task.CompletedTask;
    }

    /// <summary>
    /// Built by OnError through concatenation with no separator between messages.
    /// </summary>
    public string? FatalError { get; set; }

    /// <summary>
    /// Gets a dictionary of the errors that occurred during the process.
    /// </summary>
    public ConcurrentDictionary<Meta.QualifiedName, MessageCollection> GetSuccessMessages() => _attentionRequired;

    /// <summary>
    /// Gets a dictionary of the warnings that occurred during the process.
    /// </summary>
    public ConcurrentDictionary<Meta.QualifiedName, MessageCollection> GetFailureMessages() => _infos;

    /// <summary>
    /// The amount of errors encountered during the process.
    /// </summary>
    public int GetErrorCount() => _errorCount;

    private void SetErrorCount(int value) => _errorCount = value;

    /// <summary>
    /// The indexes of the tables that had an error.
    /// </summary>
    public HashSet<int> GetFailedWorkItemIds() => _failedWorkItemIds;

    /// <summary>
    /// For the progress screen, which calls it at each stage start so that the
    /// error count, the failed tables and both message dictionaries cover the current stage only.
    /// </summary>
    public void ClearWarningsAndErrors()
    {
        SetErrorCount(0);
        GetFailedWorkItemIds().Clear();
        GetSuccessMessages().Clear();
        GetFailureMessages().Clear();
    }

    /// <summary>
    /// Handles an error that should be written to the log files.
    /// </summary>
    /// <param name="value">The argument with the message that should be written.</param>
    public void OnError(DerivedRecord value)
    {
        // Concatenating onto a null FatalError yields just the message, so the first error needs
        // no initialisation.
        FatalError += value.Message;
        RecordError((AlertMessage)value);
    }

    /// <summary>
    /// Collects a serious error message into our state.
    /// </summary>
    /// <param name="value">The object containing the arguments for the message.</param>
    /// <remarks>
    /// This method will count the encountered error.
    /// </remarks>
    public void RecordError(AlertMessage value)
    {
        // Every error counts, even one with no matching work item or table.
        SetErrorCount(GetErrorCount() + 1);

        var error = GetWorkItems().FindById(value.GetWorkItemId());

        if (error != null)
        {
            // Marks the originating work item as failed when the tracker still holds it.
            error.SetFailed(true);
        }

        var index = value.GetTableIndex();
        Meta.QualifiedName? name = null;
        // A null or out-of-range table index leaves name null, so the message is filed under the
        // run-level Empty name and no index is added.
        var state = FindTableConfig(index);
        if (state != null)
        {
            name = state.Name;
            // The ! is valid because FindTableConfig returns a config only for a non-null,
            // in-range index.
            GetFailedWorkItemIds().Add(index!.Value);
        }

        AddMessage(isError: true, subject: name, message: value.Message!, source: value.GetSourceName(), trace: value.GetTrace());
    }

    /// <summary>
    /// Collects a warning message into our state.
    /// </summary>
    /// <param name="value">The object containing the arguments for the message.</param>
    public void RecordWarning(ValueRecord value)
    {
        // Warnings do not change the error count or the failed index set.
        Meta.QualifiedName? name = FindTableName(value.GetTableIndex());

        AddMessage(isError: false, subject: name, message: value.Message!, source: value.GetSourceName(), trace: null);
    }

    /// <summary>
    /// Routes the message by severity. Errors go to the error logger and the GetSuccessMessages
    /// dictionary; warnings go to the warning logger and the GetFailureMessages dictionary. The log
    /// text gets one prefix when there is a table name and another when there is not. The
    /// dictionary stores the raw message only, and the trace is added only to the debug log.
    /// </summary>
    private void AddMessage(bool isError, Meta.QualifiedName? subject, string message, string? source, string? trace)
    {
        // Messages without a table share the Empty key, so run-level messages collect in one
        // bucket.
        subject ??= Meta.QualifiedName.Empty;

        // Falls back to a fixed source label when the caller gives none.
        string name = source ?? StringResources.GetString(-1029292630);
        string title;
        Logger? logger;
        ConcurrentDictionary<Meta.QualifiedName, MessageCollection> concurrentDictionary;

        if (isError)
        {
            title                = StringResources.GetString(-1029292587) + name + StringResources.GetString(-1029243975);
            logger               = _errorLogger;
            concurrentDictionary = GetSuccessMessages();
        }
        else
        {
            title                = StringResources.GetString(-1029292597) + name + StringResources.GetString(-1029243975);
            logger               = _warningLogger;
            concurrentDictionary = GetFailureMessages();
        }

        string text = !Meta.QualifiedNameExtensions.HasContent(subject)
                          ? StringResources.GetString(-1029292549) + message
                          : $"{StringResources.GetString(-1029292566)}{subject}{StringResources.GetString(-1029293029)}{message}";

        logger?.Information(text);
        Helper.DebugLog(title, text + trace, null);

        // Appends to an existing collection or creates one holding this first message.
        if (concurrentDictionary.TryGetValue(subject, out var messages))
        {
            messages.Add(message);
        }
        else
        {
            messages                      = new MessageCollection {message};
            concurrentDictionary[subject] = messages;
        }
    }

    /// <summary>
    /// The two debug operations return before opening anything, so every logger stays null and all
    /// log writes are skipped. Every file is dated with the planner's start time and named after
    /// the project. Warning and error logs share one output template, and progress and history logs
    /// share another.
    /// </summary>
    public void InitializeLoggers(ReplicationOptionsViewModel options)
    {
        switch (GetOperation())
        {
            case ReplicationOperation.DebugDependencies or ReplicationOperation.DebugSchema:
                return;
        }

        string progressTemplate = StringResources.GetString(-1029290048);

        LogSavingStrategy savingStrategy = options.GetLogSaving();
        DateTime          logDate        = _planner.GetStartedAt();
        string            logName        = GetProject().Name;

        // The file path for each logger comes from the settings getter paired with it here;
        // WriteStatistics lists the same getters when it prints the log files.
        OpenLogger(ref _warningLogger, options.GetErrorTable(), StringResources.GetString(-1029290496));
        OpenLogger(ref _errorLogger, options.GetDeltaTable(), StringResources.GetString(-1029290496));
        OpenLogger(ref _progressLogger, options.GetStateTable(), progressTemplate);
        OpenLogger(ref _historyLogger, options.GetHistoryTable(), progressTemplate);
        OpenLogger(ref _screenLogger, options.GetConflictTable(), StringResources.GetString(-1029290370));
        OpenLogger(ref _jsonLogger, options.GetMetaTable(), StringResources.GetString(-1029290389));

        // Disposes any logger already held in the slot, so calling InitializeLoggers again
        // replaces an open logger instead of abandoning it.
        void OpenLogger(ref Logger? logger, string fileName, string outputTemplate)
        {
            logger?.Dispose();
            logger = Helper.LoggerGet(fileName, savingStrategy, outputTemplate, logDate, logName, false);
        }
    }

    /// <summary>
    /// Dispose the internal Serilog Logger instances.
    /// </summary>
    public void DisposeLoggers()
    {
        // Each field is set to null after disposal. Later writes then skip through their
        // null-conditional calls, and a second DisposeLoggers call does nothing.
        _errorLogger?.Dispose();
        _warningLogger?.Dispose();
        _progressLogger?.Dispose();
        _historyLogger?.Dispose();
        _jsonLogger?.Dispose();
        _screenLogger?.Dispose();
        _errorLogger = null;
        _warningLogger = null;
        _progressLogger = null;
        _historyLogger = null;
        _jsonLogger = null;
        _screenLogger = null;
    }

    /// <summary>
    /// Writes a progress entry to the progress or history log.
    /// </summary>
    /// <param name="value">The progress entry to write.</param>
    public Task WriteInfoLog(ProgressInfo value)
    {
        // No line is built when neither log that could receive it is open.
        if ((_progressLogger == null) && (_historyLogger == null))
        {
            return Task.CompletedTask;
        }

        var builder = new StringBuilder(512);

        // The object name, and the source and target levels when they are above zero, go only into
        // entries that carry an object name.
        if (Meta.QualifiedNameExtensions.HasContent(value.ObjectName))
        {
            builder.Append(value.ObjectName.ToString());

            if (value.GetSourceLevel() > 0)
            {
                builder.Append($"{StringResources.GetString(-1029290353)}{value.GetSourceLevel()}");
            }

            if (value.GetTargetLevel() > 0)
            {
                builder.Append($"{StringResources.GetString(-1029290309)}{value.GetTargetLevel()}");
            }
        }

        if (value.Message.HasContent())
        {
            // The three Replace calls run in order, so each one works on the output of the
            // previous one.
            builder.Append($"{StringResources.GetString(-1029290325)}{value.Message.Replace(StringResources.GetString(-1029261271), StringResources.GetString(-1029290275)).Replace(StringResources.GetString(-1029290287), StringResources.GetString(-1029290295)).Replace(StringResources.GetString(-1029290302), StringResources.GetString(-1029290246))}");
        }

        // The message line always ends before Details, which is written on its own line.
        builder.AppendLine();
        builder.AppendLine(value.Details);

        var message = builder.ToString();

        if (message.Length > 0)
        {
            // History entries go to the history log and all others to the progress log.
            if (value.IsHistory())
            {
                _historyLogger?.Information(message);
            }
            else
            {
                _progressLogger?.Information(message);
            }
        }

        return Task.CompletedTask;
    }

    public StringBuilder GetOutputBuffer() => _outputBuffer;

    /// <summary>
    /// Writes a message to both the console and the screen-log.
    /// </summary>
    /// <param name="text">The string you wish to log.</param>
    /// <param name="newLine">Whether to end the message with a new line.</param>
    public void WriteLine(string? text, bool newLine)
    {
        // The newline form adds Environment.NewLine to the screen-log text and uses AppendLine for
        // the buffer. A null text prints an empty console line and appends only a newline, which
        // WriteStatistics uses to end its output.
        if (newLine)
        {
            Console.WriteLine(text);
            _screenLogger?.Information(text + Environment.NewLine);
            GetOutputBuffer().AppendLine(text);
        }
        else
        {
            Console.Write(text);
            // A null text is logged as an empty string in the same-line form.
            _screenLogger?.Information(text ?? string.Empty);
            GetOutputBuffer().Append(text);
        }
    }

    public void WriteStartHeader(StageHolder value)
    {
        // Timestamps use local time, formatted with a fixed resource pattern.
        WriteLine(DateTime.Now.ToString(StringResources.GetString(-1029290257)) + StringResources.GetString(-1029291748), false);
        WriteLine(CurrentPhase ?? string.Empty, false);
    }

    public void WriteStageResult(ProgressReport value)
    {
        // The elapsed time is written without a newline. The status text then ends the line that
        // WriteStartHeader began: a fixed text when the result is Ok, otherwise a prefix followed
        // by the error message.
        string timing = value.GetElapsed().HumanizeSingle();

        string status = value.GetResult().Ok
                            ? StringResources.GetString(-1029270476)
                            : StringResources.GetString(-1029291754) + value.GetResult().ErrorMessage;

        WriteLine(StringResources.GetString(-1029262523) + timing + StringResources.GetString(-1029291772), false);
        WriteLine(status, true);
    }

    public void WriteStatistics(ReplicationReport value)
    {
        // Metadata fetch runs print no statistics. The whole block is built in one StringBuilder
        // and written with one WriteLine call, so the console, screen log and output buffer
        // receive it together.
        if (GetOperation() == ReplicationOperation.MetadataFetch)
        {
            return;
        }

        var lr = new StringBuilder(2048);
        lr.AppendLine(StringResources.GetString(-1029291719));
        lr.Append(StringResources.GetString(-1029291653));
        lr.AppendLine($"{value.GetOutcomeMessage()}");

        int tableCount = value.GetTotalTableCount();
        lr.AppendLine($"{StringResources.GetString(-1029262420)}{tableCount}");

        // Conversion projects show byte and record totals. Other projects show comparison counts,
        // and Sync or Resync operations also show write-side counts.
        if (GetProject().Type == ReplicationProjectType.Conversion)
        {
            lr.AppendLine($"{StringResources.GetString(-1029291669)}{Helper.ByteUnitSizeCombined((double)value.BytesProcessed, 1)}");
            lr.AppendLine($"{StringResources.GetString(-1029291623)}{Helper.SizeToSizeUnitCombined((double)value.RecordsProcessed, 1)}");
        }
        else
        {
            lr.AppendLine($"{StringResources.GetString(-1029291639)}{Helper.PluralizeN(value.RecordsProcessed, StringResources.GetString(-1029267861))}{StringResources.GetString(-1029269621)}{Helper.Pluralize((long)tableCount, StringResources.GetString(-1029261199))}");
            lr.AppendLine($"{StringResources.GetString(-1029291591)}{Helper.PluralizeN(value.GetEqualRecords(), StringResources.GetString(-1029267861))}");
            lr.AppendLine($"{StringResources.GetString(-1029291604)}{Helper.PluralizeN(value.GetAddedRecords(), StringResources.GetString(-1029267861))}");
            lr.AppendLine($"{StringResources.GetString(-1029291613)}{Helper.PluralizeN(value.GetChangedRecords(), StringResources.GetString(-1029267861))}");
            lr.AppendLine($"{StringResources.GetString(-1029291568)}{Helper.PluralizeN(value.GetDeletedRecords(), StringResources.GetString(-1029267861))}");
            lr.AppendLine(StringResources.GetString(-1029291719));

            if (GetOperation() is ReplicationOperation.SyncAndValidate or ReplicationOperation.ReplicateAndValidate)
            {
                lr.AppendLine($"{StringResources.GetString(-1029291583)}{Helper.PluralizeN(value.GetWriteTouchedRecords(), StringResources.GetString(-1029267861))}{StringResources.GetString(-1029269621)}{Helper.Pluralize((long)tableCount, StringResources.GetString(-1029261199))}");
                lr.AppendLine($"{StringResources.GetString(-1029291604)}{Helper.PluralizeN(value.GetWriteAddedRecords(), StringResources.GetString(-1029267861))}");
                lr.AppendLine($"{StringResources.GetString(-1029291613)}{Helper.PluralizeN(value.GetWriteChangedRecords(), StringResources.GetString(-1029267861))}");
                lr.AppendLine($"{StringResources.GetString(-1029291568)}{Helper.PluralizeN(value.GetWriteDeletedRecords(), StringResources.GetString(-1029267861))}");
                lr.AppendLine(StringResources.GetString(-1029291719));
            }
        }

        lr.AppendLine($"{StringResources.GetString(-1029291533)}{value.GetParallelDegree()}");
        lr.AppendLine(StringResources.GetString(-1029291719));

        // The rate lines below are skipped when t is NaN, zero or negative. Bytes per second is
        // shown only inside that branch and only when above zero.
        double t = value.GetRecordsPerSecond();

        // Each phase duration is listed only when HasValue reports one. Total time is always
        // listed.
        if (Util.Helpers.HumanizerHelper.HasValue(value.DataCopyTime))
        {
            lr.AppendLine($"{StringResources.GetString(-1029291549)}{Util.Helpers.HumanizerHelper.HumanizeSimple(value.DataCopyTime)}");
        }

        if (Util.Helpers.HumanizerHelper.HasValue(value.GetLoadTime()))
        {
            lr.AppendLine($"{StringResources.GetString(-1029292024)}{Util.Helpers.HumanizerHelper.HumanizeSimple(value.GetLoadTime())}");
        }

        if (Util.Helpers.HumanizerHelper.HasValue(value.GetWriteTime()))
        {
            lr.AppendLine($"{StringResources.GetString(-1029291985)}{Util.Helpers.HumanizerHelper.HumanizeSimple(value.GetWriteTime())}");
        }

        lr.AppendLine($"{StringResources.GetString(-1029291955)}{Util.Helpers.HumanizerHelper.HumanizeSimple(value.TotalTime)}");

        if (!double.IsNaN(t) && t > 0.0)
        {
            lr.AppendLine($"{StringResources.GetString(-1029291623)}{Helper.SizeToSizeUnitCombined(t, 1)}{StringResources.GetString(-1029291906)}");

            if (value.GetBytesPerSecond() > 0.0)
            {
                lr.AppendLine($"{StringResources.GetString(-1029291669)}{Helper.ByteUnitSizeCombined(value.GetBytesPerSecond(), 1)}{StringResources.GetString(-1029291906)}");
            }
        }

        lr.AppendLine(StringResources.GetString(-1029291719));
        WriteLine(lr.ToString(), false);

        // Lists each configured log file with its size; missing or unset paths are skipped by
        // WriteLogFileLine.
        WriteLogFileLine(StringResources.GetString(-1029291928), GetProject().GetProjectSettings().GetStateTable());
        WriteLogFileLine(StringResources.GetString(-1029291874), GetProject().GetProjectSettings().GetDeltaTable());
        WriteLogFileLine(StringResources.GetString(-1029291890), GetProject().GetProjectSettings().GetHistoryTable());
        WriteLogFileLine(StringResources.GetString(-1029291846), GetProject().GetProjectSettings().GetErrorTable());
        WriteLogFileLine(StringResources.GetString(-1029291868), GetProject().GetProjectSettings().GetMetaTable());
        WriteLogFileLine(StringResources.GetString(-1029291823), GetProject().GetProjectSettings().GetConflictTable());

        WriteLine(null, true);
    }

    public void WriteJsonSummary(ReplicationReport value)
    {
        // Writes nothing when the JSON logger was never opened or is already disposed, so
        // FinishReport must call this before DisposeLoggers.
        if (_jsonLogger == null)
        {
            return;
        }

        // The output has two top-level entries: the run summary dictionary and a list with one
        // dictionary per table.
        var properties = new Dictionary<string, object?>();

        var dictionary = new Dictionary<string, object?>
        {
            { StringResources.GetString(-1029291837), value.GetSelectedTableCount() },
            { StringResources.GetString(-1029291796), value.GetTotalTableCount() },
            { StringResources.GetString(-1029291237), value.GetSuccessfulTableCount() },
            { StringResources.GetString(-1029291259), value.GetFailedTableCount() },
            { StringResources.GetString(-1029254342), value.RecordsTotal },
            { StringResources.GetString(-1029247069), value.BytesTotal }
        };
        dictionary.Add(StringResources.GetString(-1029291215), value.TotalTime.TotalSeconds);

        // HasConversion is tested first, so a project type that reports both conversion and
        // replication gets only the conversion fields.
        if (GetProject().Type.HasConversion())
        {
            dictionary.Add(StringResources.GetString(-1029291230), value.DataCopyTime.TotalSeconds);
            dictionary.Add(StringResources.GetString(-1029255010), value.RecordsProcessed);
            dictionary.Add(StringResources.GetString(-1029291188), value.GetRecordsPerSecond());
            dictionary.Add(StringResources.GetString(-1029247201), value.BytesProcessed);
            dictionary.Add(StringResources.GetString(-1029291156), value.GetBytesPerSecond());
        }
        else if (GetProject().Type.HasReplication())
        {
            dictionary.Add(StringResources.GetString(-1029291118), value.GetLoadTime().TotalSeconds);
            dictionary.Add(StringResources.GetString(-1029291078), value.GetRecordsPerSecond());
            dictionary.Add(StringResources.GetString(-1029291045), value.RecordsProcessed);
            dictionary.Add(StringResources.GetString(-1029291064), value.GetEqualRecords());
            dictionary.Add(StringResources.GetString(-1029291020), value.GetAddedRecords());
            dictionary.Add(StringResources.GetString(-1029291040), value.GetChangedRecords());
            dictionary.Add(StringResources.GetString(-1029291506), value.GetDeletedRecords());

            // Write-side fields appear only for Sync and Resync operations.
            if (GetOperation() is ReplicationOperation.SyncAndValidate or ReplicationOperation.ReplicateAndValidate)
            {
                dictionary.Add(StringResources.GetString(-1029291468), value.GetWriteTime().TotalSeconds);
                dictionary.Add(StringResources.GetString(-1029291425), value.GetWriteRecordsPerSecond());
                dictionary.Add(StringResources.GetString(-1029291394), value.GetWriteTouchedRecords());
                dictionary.Add(StringResources.GetString(-1029291415), value.GetWriteAddedRecords());
                dictionary.Add(StringResources.GetString(-1029291369), value.GetWriteChangedRecords());
                dictionary.Add(StringResources.GetString(-1029291329), value.GetWriteDeletedRecords());
            }
        }

        // Outcome is one fixed text for Perfect and another for every other outcome.
        dictionary.Add(StringResources.GetString(-1029291353), value.GetRunOutcome() == ProjectRunOutcome.Perfect ? StringResources.GetString(-1029291319) : StringResources.GetString(-1029291302));
        dictionary.Add(StringResources.GetString(-1029291265), value.GetOutcomeMessage());
        // The fatal error key is present only when there is text.
        if (value.FatalError.HasContent())
        {
            dictionary.Add(StringResources.GetString(-1029250673), value.FatalError);
        }

        var list = new List<Dictionary<string, object?>>();

        // DistinctBy gives each table name a single entry, and configs with a null name are
        // skipped.
        foreach (TableReplicationConfig source in GetProject().SelectedTables.DistinctBy(x => x.Name))
        {
            if (source.Name == null)
            {
                continue;
            }

            // A table with no transfer status is reported with the zero values of a new
            // TransferStatus.
            TransferStatus status = source.Status.TableStatusResult() ?? new TransferStatus();
            // The success flag is true when no error messages were filed under this table's name.
            var tableEntry = new Dictionary<string, object?>
            {
                { StringResources.GetString(-1029291289), source.Name.Parent },
                { StringResources.GetString(-1029254090), source.Name.Name },
                { StringResources.GetString(-1029292774), source.TargetName?.Parent },
                { StringResources.GetString(-1029256665), source.TargetName?.Name },
                { StringResources.GetString(-1029257531), GetSuccessMessages().All(x => x.Key != source.Name) }
            };

            // This switch tests exact project types, so types other than Conversion and Sync get
            // only the name fields and the success flag.
            switch (GetProject().Type)
            {
                case ReplicationProjectType.Conversion:
                    tableEntry.Add(StringResources.GetString(-1029291230), status.TimeTotalSec);
                    tableEntry.Add(StringResources.GetString(-1029247201), status.BytesProcessed);
                    tableEntry.Add(StringResources.GetString(-1029291156), status.BytesReadPerSecond);
                    tableEntry.Add(StringResources.GetString(-1029255010), status.RecordsProcessed);
                    tableEntry.Add(StringResources.GetString(-1029291188), status.RecordsPerSecond);
                    tableEntry.Add(StringResources.GetString(-1029292793), status.TimeCopyToRemoteMs);
                    // Insert-from-remote time is included only when above zero.
                    if (status.TimeInsertFromRemoteMs > decimal.Zero)
                    {
                        tableEntry.Add(StringResources.GetString(-1029292759), status.TimeInsertFromRemoteMs);
                    }

                    break;

                case ReplicationProjectType.Replication:
                    tableEntry.Add(StringResources.GetString(-1029292721), source.GetComparisonKey());
                    TableStats sourceStats = source.GetSourceStats();
                    tableEntry.Add(StringResources.GetString(-1029291118), sourceStats.TimeTotalSec);
                    tableEntry.Add(StringResources.GetString(-1029291078), sourceStats.RecordsPerSecond);
                    tableEntry.Add(StringResources.GetString(-1029292736), sourceStats.RecordsTotal);
                    tableEntry.Add(StringResources.GetString(-1029291064), sourceStats.EqualRecords);
                    tableEntry.Add(StringResources.GetString(-1029291020), sourceStats.AddedRecords);
                    tableEntry.Add(StringResources.GetString(-1029291040), sourceStats.ChangedRecords);
                    tableEntry.Add(StringResources.GetString(-1029291506), sourceStats.DeletedRecords);
                    tableEntry.Add(StringResources.GetString(-1029292690), sourceStats.FailedRecords);

                    if (GetOperation() is ReplicationOperation.SyncAndValidate or ReplicationOperation.ReplicateAndValidate)
                    {
                        TableStats targetStats = source.GetTargetStats();
                        long touchedRecords = targetStats.GetTotalRecords();
                        tableEntry.Add(StringResources.GetString(-1029291468), targetStats.TimeTotalSec);
                        // The write rate divides touched records by target time through
                        // MathSimple.Div.
                        tableEntry.Add(StringResources.GetString(-1029291425), Util.Helpers.MathSimple.Div((double)touchedRecords, targetStats.TimeTotalSec));
                        tableEntry.Add(StringResources.GetString(-1029292651), touchedRecords);
                        tableEntry.Add(StringResources.GetString(-1029291415), targetStats.AddedRecords);
                        tableEntry.Add(StringResources.GetString(-1029291369), targetStats.ChangedRecords);
                        tableEntry.Add(StringResources.GetString(-1029291329), targetStats.DeletedRecords);
                        tableEntry.Add(StringResources.GetString(-1029292611), targetStats.FailedRecords);
                    }

                    break;
            }

            // Error messages for the table are attached only when there is at least one.
            GetSuccessMessages().TryGetValue(source.Name, out MessageCollection? messages);
            if (messages != null && messages.Length > 0)
            {
                tableEntry.Add(StringResources.GetString(-1029264142), messages);
            }

            list.Add(tableEntry);
        }

        properties.Add(StringResources.GetString(-1029254789), dictionary);
        properties.Add(StringResources.GetString(-1029256996), list);
        // Serialised as indented JSON and written as one entry to the JSON log and the debug log.
        string json = properties.ToJson(JsonHelper.OptionsIndented);
        _jsonLogger.Information(json);
        Helper.DebugLog(json, null, null);
    }

    public long GetRunBytesProcessed() => _runBytesProcessed;

    public long GetRunRecordsProcessed() => _runRecordsProcessed;

    /// <summary>
    /// Adds the given amount to the records processed in this run.
    /// </summary>
    /// <param name="value">The amount of records to add.</param>
    public void AddRunRecordsProcessed(long value) => Interlocked.Add(ref _runRecordsProcessed, value);

    /// <summary>
    /// Adds the given amount to the bytes processed in this run.
    /// </summary>
    /// <param name="value">The amount of bytes to add.</param>
    public void AddRunBytesProcessed(long value) => Interlocked.Add(ref _runBytesProcessed, value);

    /// <summary>
    /// Reserves a range of sequence numbers for the current run.
    /// </summary>
    /// <param name="count">The size of the range to reserve.</param>
    /// <returns>The first number of the reserved range.</returns>
    public ulong ReserveSequenceRange(ulong count)
    {
        // Interlocked.Add returns the counter after the addition, so subtracting count gives the
        // first reserved number. For example, with _sequence at 1 and count 10, next is 11,
        // numbers 1 to 10 are reserved, and the next call starts at 11. A count of 0 returns the
        // current value and reserves nothing.
        var next = Interlocked.Add(ref _sequence, count);
        // The planner receives the counter as read after the addition.
        _planner.SetOffset(_sequence);

        return next - count;
    }

    /// <summary>
    /// Calculates the time that has passed since the run started.
    /// </summary>
    public TimeSpan GetTimeOffset()
    {
        DateTime now     = DateTime.UtcNow;
        // The start time is converted to UTC so both operands of the subtraction use the same
        // kind.
        DateTime started = _planner?.GetStartedAt().ToUniversalTime() ?? DateTime.UtcNow;
        return now - started;
    }

    public TimeSpan GetEngineDuration() => _planner?.GetElapsed() ?? TimeSpan.Zero;

    public string? GetRunTag() => _runTag;

    public void SetRunTag(string value) => _runTag = value;

    /// <summary>
    /// The callback that is run with the run request before the planner is executed.
    /// </summary>
    public Func<ConversionRequest, Util.Result>? RunHandler { get; set; }

    public Task StartTableSelection(TableSelection selection, Meta.QualifiedName[] names, bool replicated)
    {
        // Delegates selection to the planner.
        return _planner.PrepareTablesAsync(replicated, names, selection);
    }

    /// <summary>
    /// Resets the work items and the queue of the planner.
    /// </summary>
    public void ResetEngine()
    {
        ResetWorkItems();
        _planner.ResetQueue();
    }

    private ReplicationReport CreateReport()
    {
        // indent holds the first non-null log file path, tried in this order; RunNotes records
        // that file's directory.
        string indent = GetProject().GetProjectSettings().GetConflictTable() ?? GetProject().GetProjectSettings().GetMetaTable() ?? GetProject().GetProjectSettings().GetStateTable() ?? GetProject().GetProjectSettings().GetDeltaTable() ??
                        GetProject().GetProjectSettings().GetHistoryTable() ?? GetProject().GetProjectSettings().GetErrorTable() ?? string.Empty;

        // The run id comes from the planner's run number, and every report gets a new Guid.
        var value = new ReplicationReport(GetEngineIdentifier(), GetProject(), GetOperation());
        value.SetRunUuid(Guid.NewGuid());
        value.SetSourcePath(GetRunTag());
        value.SetStartTime(_planner.GetStartedAt());
        // The end time is stamped when the report is created, before the planner runs.
        value.SetEndTime(DateTime.Now);
        value.RunNotes = Path.GetDirectoryName(indent);

        // RunAsync later serialises this auxiliary state into the delay request, so the project
        // must keep this report.
        GetProject().SetAuxiliaryState(value);

        // Telemetry for the project is sent when the run starts, before any work.
        value.SendProjectTelemetry();

        return value;
    }

    /// <summary>
    /// The order is fixed. Times and results are copied into the report, then the console
    /// statistics and JSON summary are written, and only then are the loggers disposed; disposing
    /// earlier would make WriteJsonSummary return without output and drop the screen-log copy of
    /// the statistics. The finish event is skipped in the RunView application.
    /// </summary>
    private void FinishReport(Stopwatch incomingStopwatch, ReplicationReport incomingSum, ResultTuple incomingRr)
    {
        // The parallel degree is the tracker's peak number of running items.
        incomingSum.SetParallelDegree(GetWorkItems().PeakRunning());

        incomingSum.TotalTime = incomingStopwatch.Elapsed;
        incomingSum.DataCopyTime = _report.DataCopyTime;
        incomingSum.SetLoadTime(_report.GetLoadTime());
        incomingSum.SetWriteTime(_report.GetWriteTime());
        // ApplyResults receives the planner's previous stage, the tables, both message
        // dictionaries and both validation dictionaries.
        incomingSum.ApplyResults(incomingRr, _planner.GetPreviousStage(), GetSelectedTables(), GetSuccessMessages(), GetFailureMessages(), _tableHashes, _recordCounts);

        WriteStatistics(incomingSum);
        WriteJsonSummary(incomingSum);
        DisposeLoggers();

        if (Helper.AppName != AppName.RunView)
        {
            incomingSum.SendRunFinishEvent(DateTime.Now, null);
        }
    }

    /// <summary>
    /// Rebuilds both totals from scratch. For example, RecordsRun values of 100, null and 50 give
    /// RecordsTotal 150.
    /// </summary>
    private void RecalculateTotals()
    {
        RecordsTotal = 0;
        BytesTotal = 0;

        foreach (TableReplicationConfig i in GetSelectedTables())
        {
            RecordsTotal += i.GetTableOptions().RecordsRun ?? 0;
            BytesTotal += i.GetTableOptions().BytesRun ?? 0;
        }
    }

    /// <summary>
    /// Works in two passes over the completed items. The first zeroes the counters of every table
    /// with a copy or import item; the second adds each item's stats. Zeroing inside the adding
    /// loop would wipe earlier slices of the same table. For example, slices of 40 and 60 records
    /// give 100, and repeating the aggregation gives 100 again. Items without a table index are
    /// skipped.
    /// </summary>
    private void AggregateCopyStats()
    {
        var s = GetWorkItems().GetCompletedByParent(null);

        foreach (WorkItem x in s)
        {
            if (x.GetTableIndex() == null)
            {
                continue;
            }

            // The index is used without a bounds check, so it must be a valid position in the
            // selected tables.
            var state = GetSelectedTables()[x.GetTableIndex()!.Value];
            WorkItems.WorkItemType workItemType = x.Definition.Type;

            switch (workItemType)
            {
                case WorkItems.WorkItemType.ExportData or WorkItems.WorkItemType.LoadTableData
                                                        or WorkItems.WorkItemType.StreamDataIntoRemoteStorage:
                    state.Status.TableStatusResult().RecordsProcessed = 0;
                    state.Status.TableStatusResult().BytesProcessed = 0;
                    state.Status.TableStatusResult().TimeTotalMs = 0;
                    state.Status.TableStatusResult().TimeCopyToRemoteMs = 0;

                    continue;

                // Import items reset only their insert-from-remote time.
                case WorkItems.WorkItemType.ImportData:
                    state.Status.TableStatusResult().TimeInsertFromRemoteMs = 0;

                    continue;
            }
        }

        foreach (WorkItem x in s)
        {
            if (x.GetTableIndex() == null)
            {
                continue;
            }

            var state = GetSelectedTables()[x.GetTableIndex()!.Value];
            Meta.Model.Table? table = GetProject().GetPrimaryDatabase().FindTable(state.TargetName);
            var completionStatus = x.Definition.Type;

            switch (completionStatus)
            {
                case WorkItems.WorkItemType.ExportData or WorkItems.WorkItemType.LoadTableData
                                                        or WorkItems.WorkItemType.StreamDataIntoRemoteStorage:
                    ProgressStats status = x.GetProgressStats()!;
                    state.Status.TableStatusResult().RecordsProcessed += status.RecordsProcessed;
                    state.Status.TableStatusResult().BytesProcessed += status.BytesProcessed;
                    state.Status.TableStatusResult().TimeTotalMs += status.TimeTotalMs;
                    // Copy-to-remote time is taken from the item's own timer.
                    state.Status.TableStatusResult().TimeCopyToRemoteMs += x.Timer.ElapsedMilliseconds;

                    // When the target table is not in the primary database model, only the config
                    // is updated.
                    if (table == null)
                    {
                        continue;
                    }

                    // The model table takes the running sum, so after the last slice it holds the
                    // table's full totals.
                    table.Records = state.Status.TableStatusResult().RecordsProcessed;
                    table.Bytes = state.Status.TableStatusResult().BytesProcessed;

                    continue;

                case WorkItems.WorkItemType.ImportData:
                    state.Status.TableStatusResult().TimeInsertFromRemoteMs += x.Timer.ElapsedMilliseconds;

                    continue;
            }
        }
    }

    /// <summary>
    /// Copies each completed item's TableStats to its table. Items without stats or a table index
    /// are skipped. When several items map to one table, the last one enumerated wins because the
    /// stats are assigned rather than summed.
    /// </summary>
    private void AggregateComparisonStats(bool readFromLocalMetadata, bool clearTaskData)
    {
        foreach (WorkItem v in GetWorkItems().GetCompletedByParent(null))
        {
            if (v.GetTableStats() == null)
            {
                continue;
            }

            if (v.GetTableIndex() != null)
            {
                TableReplicationConfig value = GetSelectedTables()[v.GetTableIndex()!.Value];
                if (readFromLocalMetadata)
                {
                    // Source stats take the object returned by ObjectExtensions.Clone, while
                    // target stats below take the work item's own object. RecordsRun becomes the
                    // item's total record count.
                    value.SetSourceStats(ObjectExtensions.Clone(v.GetTableStats()));
                    value.GetTableOptions().RecordsRun = v.GetTableStats().GetTotalRecords();
                    GetWorkItems().GetRelated(v.GetJobGroupId());
                }
                else
                {
                    value.SetTargetStats(v.GetTableStats());
                }
            }
        }
    }

    private void EnqueueWorker((WorkItem2 Worker, WorkerConnectivity Connection) value)
    {
        // Only the worker is queued; the connection part of the tuple is not used here.
        GetWorkItems().Enqueue(value.Worker);
    }

    private async Task ScheduleImportAsync(WorkItem workItem)
    {
        // The work item must carry a valid table index.
        TableReplicationConfig table     = GetSelectedTables()[workItem.GetTableIndex()!.Value];
        int                    partition = workItem.Definition.GetPartition();

        // A path with data is split into one slice per separator-delimited entry. With no data or
        // an empty path, the slice array holds a single null, so one import is scheduled for the
        // whole partition. For example, a path of three entries schedules three imports.
        string[] slices = workItem.Definition.HasData() && workItem.Definition.GetPath().HasContent()
                              ? workItem.Definition.GetPath().SplitSimple(StringResources.GetString(-1029290036))
                              : new string[1];

        // Imports are awaited one at a time, in path order.
        foreach (string slice in slices)
        {
            await ImportScheduler.ScheduleImport(_planner.GetDatabases(), _planner.GetPrimaryDatabase(), table, partition, slice, _planner.GetStartedAt(), _planner.GetContext());
        }
    }

    private async Task SanitizeAsync(WorkItem workItem)
    {
        ComparisonInfo comparison = workItem.Definition.GetComparison();
        // The comparison receives the group parent's TableStats, found by the group key, so
        // sanitizing sees the totals summed by AggregateGroupStats. FindByKey is not null-checked,
        // so the group's parent must still be in the tracker.
        comparison.Stats = GetWorkItems().FindByKey(workItem.GetJobGroupId()).GetTableStats();

        await SanitizeTaskFactory.CreateSanitizeTask(comparison, _planner.GetContext());
    }

    private void WriteLogFileLine(string label, string? path)
    {
        // Null or whitespace paths and files that do not exist print nothing.
        if (StringExtensions.IsNullOrWhiteSpace(path))
        {
            return;
        }

        var file = new FileInfo(path!);
        if (file.Exists)
        {
            (string size, string unit) = Helper.ByteUnitSize((double)file.Length, 1);

            // Prints the label with the file size and unit on one line, then the path on the next.
            WriteLine($"{label}{StringResources.GetString(-1029262523)}{size}{StringResources.GetString(-1029262457)}{unit}{StringResources.GetString(-1029243975)}", false);
            WriteLine(StringResources.GetString(-1029291748) + path, true);
        }
    }
}
#nullable restore
