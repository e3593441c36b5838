/*
 * Keeps the shared state of one loader run and routes worker callbacks into it. The constructor
 * wraps the caller's callbacks so that every batch the loader enqueues passes through
 * EnqueueBatchAsync into the JobTracker. It then builds the MetadataLoader, creates the loggers
 * and indexes the tables by name. During the run, worker callbacks for metadata, sizes, progress,
 * completions, errors and warnings update the project model, the tracker and the concurrent
 * dictionaries. ProgressUpdate folds finished jobs into per-table counters and stage durations.
 * Run ends by populating the report, printing it, writing the JSON statistics, disposing the logs
 * and saving a run record.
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
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Meta.Partitioning;
using MetaAdapter;
using MetaAdapter.Base.Model;
using ReplicationEngine;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using ReplicationEngine.WorkItems.Metadata;
using Serilog.Core;
using Util;
using Util.Diagnostics;
using Util.Extensions;
using Util.Helpers;
using Util.Json;
using Helper = Util.Helper;
using FullConvertConsole;

/// <summary>
///     Central state object created per performed run: wraps the metadata loader, keeps the job queue,
///     table sizes and progress, collects errors and warnings and writes the final report.
/// </summary>
public sealed class MetadataSource
{
    /// <summary>
    ///     Loader that performs the run.
    /// </summary>
    private readonly MetadataLoader loader;

    /// <summary>
    ///     Store that receives the run record.
    /// </summary>
    private readonly DataSource dataSource;

    /// <summary>
    ///     Replication project.
    /// </summary>
    private readonly ReplicationProject project;

    /// <summary>
    ///     What to perform.
    /// </summary>
    private readonly ReplicationOperation operation;

    /// <summary>
    ///     Run options.
    /// </summary>
    private readonly ReplicationOptions2 options;

    /// <summary>
    ///     Last progress stage.
    /// </summary>
    private ProgressStage progressStage;

    /// <summary>
    ///     Last sub-stage information
    /// </summary>
    private string progressSubStage;

    /// <summary>
    ///     Number of total records across all tables
    /// </summary>
    private long recordsTotal;

    /// <summary>
    ///     Number of total bytes across all tables
    /// </summary>
    private long bytesTotal;

    /// <summary>
    /// Backing field of ConnectivityClosedHandler. WrapCallbacks takes it from the caller's
    /// ConnectivityClosed callback, and it is awaited before each batch of up to 100 items is
    /// enqueued.
    /// </summary>
    private Func<(WorkItemState, WorkerConnectivity)[], Task> connectivityClosed;

    /// <summary>
    /// Backing field of ConnectivityOpenedHandler. It comes from the caller's ConnectivityOpened
    /// callback and is awaited after each batch has been put into the job tracker.
    /// </summary>
    private Func<(WorkItemState, WorkerConnectivity)[], Task> connectivityOpened;

    /// <summary>
    ///     Project tables ordered by their index.
    /// </summary>
    private readonly ReplicationTable[] tables;

    /// <summary>
    ///     Names of the project tables.
    /// </summary>
    private readonly QualifiedName[] tableNames;

    /// <summary>
    /// Grows by the Name of every ReplicationRecord passed to AddError, with the names appended one
    /// after another and no separator between them.
    /// </summary>
    private string messageLog;

    /// <summary>
    /// Incremented once per call of the ExtendedStringRecord overload of AddError, which also
    /// receives every ReplicationRecord error.
    /// </summary>
    private int errorCount;

    /// <summary>
    /// Created by LogInitialize and disposed and set to null by LogDispose. Every write goes
    /// through a null-conditional call. While a logger is null, as in None and MetadataFetch runs
    /// or after disposal, its output is dropped without error.
    /// </summary>
    private Logger consoleLog;
    private Logger errorLog;
    private Logger warningLog;
    private Logger dataWarningLog;
    private Logger dataErrorLog;
    private Logger statisticsLog;

    /// <summary>
    /// Running totals fed through Interlocked.Add, so workers on several threads can add sizes at
    /// once without losing updates.
    /// </summary>
    private long compressedFileSize;

    private long fileSize;

    /// <summary>
    /// Copied into the report summary when Run builds the statistics model, so it must be set
    /// before Run starts if it is to appear there.
    /// </summary>
    private string jobLinks;

    /// <summary>
    /// Backing field of LogSettingsDelegate. Run invokes it once before the loader and skips the
    /// loader when its result is not Ok.
    /// </summary>
    private Func<ReplicationOptions2, Result> logSettingsDelegate;

    /// <summary>
    ///     Progress information.
    /// </summary>
    private readonly ProjectRunReport runReport = new();

    /// <summary>
    /// Holds queued, running and finished jobs. ProgressInitialize and Cancel reset it, and the
    /// group counts, progress aggregation and follow-up imports and compares all read from it.
    /// </summary>
    private readonly JobTracker jobTracker = new();

    /// <summary>
    ///     table full name to index data
    /// </summary>
    private readonly Dictionary<QualifiedName, int> tableIndexes = new();

    /// <summary>
    /// Used as a concurrent set of dropped table names: only the keys are read, and every value
    /// stored is null.
    /// </summary>
    private readonly ConcurrentDictionary<QualifiedName, object> droppedTables = new();

    /// <summary>
    ///     Track precomputed table hash (can be null)
    /// </summary>
    private readonly ConcurrentDictionary<QualifiedName, long?> tableHashes = new();

    /// <summary>
    ///     Values fetched for validation, by table and side (true for the source)
    /// </summary>
    private readonly ConcurrentDictionary<(QualifiedName, bool), ValidationTask> fetchedValidations = new();

    /// <summary>
    ///     Track precomputed table count (can be null)
    /// </summary>
    private readonly ConcurrentDictionary<QualifiedName, long?[]> tableCounts = new();

    /// <summary>
    ///     Track table errors
    /// </summary>
    private readonly ConcurrentDictionary<QualifiedName, MessageCollection> tableErrors = new();

    /// <summary>
    ///     Track table warnings
    /// </summary>
    private readonly ConcurrentDictionary<QualifiedName, MessageCollection> tableWarnings = new();

    /// <summary>
    /// Positions in the tables array of tables that reported an error. Because it is a set,
    /// repeated errors for one table are recorded once.
    /// </summary>
    private readonly HashSet<int> failedTableIndexes = [];

    /// <summary>
    ///     Final report text lines.
    /// </summary>
    private readonly StringBuilder consoleOutput = new(4096);

    /// <summary>
    ///     Next unique ID for added tasks
    /// </summary>
    private ulong nextTaskId = 1;

    /// <summary>
    /// Fields are assigned before the loader is built because Project() and Operation() read them.
    /// WrapCallbacks must also store the original connectivity handlers before the loader can
    /// enqueue anything through the wrapper.
    /// </summary>
    public MetadataSource(
        int workerId,
        ReplicationProject project,
        ReplicationOperation operation,
        ReplicationOptions2 options,
        ReplicationCallbacks callbacks,
        DataSource dataSource,
        CancellationToken cancellationToken
    )
    {
        this.project = project;
        this.operation = operation;
        this.options = options;
        this.dataSource = dataSource;
        var wrappedCallbacks = WrapCallbacks(callbacks);
        var metadataLoader = new MetadataLoader(workerId, options, Project(), Operation(), wrappedCallbacks,
            dataSource, cancellationToken);
        metadataLoader.SetCurrentLabel(options.Label);
        metadataLoader.SetPendingBatch(options.Filter);
        loader = metadataLoader;
        // LogInitialize reads the loader's start time, so it has to follow the assignment of
        // loader above.
        LogInitialize(Project().GetOptions());
        // Sorted by GetIndex. TableAt, progress_stage and import_job index this array by position,
        // so they rely on a table's position matching the index that its jobs and records carry.
        tables = loader.GetTables().OrderBy(a => a.GetRunId()).ToArray();
        tableNames = Tables().Select(a => a.GetSourceName()).ToArray();
        // Dictionary.Add throws on a repeated key, so two project tables with the same qualified
        // name stop construction.
        foreach (var table in Tables()) TableIndexes().Add(table.GetSourceName(), table.GetRunId());
    }

    /// <summary>
    ///     Replication project
    /// </summary>
    public ReplicationProject Project() => project;

    /// <summary>
    ///     Current replication operation
    /// </summary>
    public ReplicationOperation Operation() => operation;

    /// <summary>
    ///     Run options
    /// </summary>
    public ReplicationOptions2 Options() => options;

    /// <summary>
    ///     Worker identifier
    /// </summary>
    public int WorkerId() => loader.GetWorkerId();

    /// <summary>
    ///     Runs the replication and stores the run record.
    /// </summary>
    public async Task<ResultTuple> Run()
    {
        // Paired with RunFinished in the finally block, so the finish is logged even when the
        // loader or the save throws.
        StateLog.RunStarted();
        try
        {
            var stopwatch = Stopwatch.StartNew();
            // The report model is built before the run starts. It also becomes the project's extra
            // info, which is later serialized into the run record.
            var reportModel = statistics_model();
            // Without a delegate the check counts as successful. A failing delegate result skips
            // the loader, but the run still reaches the statistics and the saved record.
            var reportResult = (ResultTuple)(LogSettingsDelegate?.Invoke(Options()) ?? ResultTuple.Success);
            if (reportResult.Ok)
            {
                reportResult = await loader.RunCoreAsync();
                // After the loader returns, the tracker and the loader's queue are emptied so that
                // no leftover jobs outlive the run.
                Cancel();
            }

            // Runs whatever the outcome of the settings check and the loader. It fills the model,
            // prints the report, writes the JSON log and closes all loggers.
            statistics_update(stopwatch, reportModel, reportResult);

            var runRecord = new ProjectRunRecord
            {
                RunId = WorkerId(),
                Operation = Operation(),
                Outcome = reportModel.GetRunOutcome(),
                // GetExtraInfo returns the model registered in statistics_model, so the saved
                // details carry the populated statistics.
                DetailsJson = Project().GetExtraInfo().ToJson(null),
                // The duration covers the whole method up to here, report writing included,
                // because the stopwatch was started first.
                Duration = stopwatch.Elapsed,
            };

            await dataSource.SaveProjectRunAsync(runRecord);
            return reportResult;
        }
        finally
        {
            LogDispose();
            StateLog.RunFinished();
        }
    }

    /// <summary>
    /// Set only by ProgressInitialize, from the loader's current stage.
    /// </summary>
    public ProgressStage ProgressStageGet() => progressStage;

    private void ProgressStageSet(ProgressStage value) => progressStage = value;

    /// <summary>
    ///     The progress sub stage.
    /// </summary>
    public string ProgressSubStage
    {
        get => progressSubStage;
        private set => progressSubStage = value;
    }

    /// <summary>
    ///     Number of total records across all tables
    /// </summary>
    public long ProgressRecordsTotalGet() => recordsTotal;

    private void ProgressRecordsTotalSet(long value) => recordsTotal = value;

    /// <summary>
    ///     Number of total bytes across all tables
    /// </summary>
    public long ProgressBytesTotalGet() => bytesTotal;

    private void ProgressBytesTotalSet(long value) => bytesTotal = value;

    /// <summary>
    ///     Initializes the progress.
    /// </summary>
    /// <param name="progress">The progress.</param>
    public void ProgressInitialize(ProgressStageHolder progress)
    {
        // Clearing the tracker first means each new progress phase starts with no queued, running
        // or finished jobs left from earlier phases.
        ResetJobs();
        ProgressStageSet(loader.GetCurrentStage());
        ProgressSubStage = loader.StatusText;
        // Prints the timestamp and the sub stage without ending the line. The ProgressReport
        // overload ends it later.
        ConsoleWrite(progress);
    }

    /// <summary>
    /// Recomputes per-table figures from finished jobs according to the reported stage. It then
    /// adds the report's elapsed time to one of three durations in runReport and prints the elapsed
    /// time and result. A stage not named in a switch changes nothing in that switch.
    /// </summary>
    public void ProgressUpdate(ProgressReport progress)
    {
        switch (progress.GetStage())
        {
            case ProgressStage.Mapping:
            {
                // In the Mapping stage only the record and byte totals are refreshed, from the
                // tables' RecordsRun and BytesRun.
                progress_counters();
                break;
            }
            case ProgressStage.Copying:
            {
                progress_stage();
                // In the Copying stage the transfer counters are rebuilt first, and the comparison
                // statistics are copied afterwards.
                progress_stage_import(true, false);
                break;
            }
            case ProgressStage.IntermediateRemapping:
            case ProgressStage.ExportData:
            {
                progress_stage();
                break;
            }
            case ProgressStage.DataValidationFetch:
            case ProgressStage.CompareData:
            {
                progress_stage_import(true, false);
                progress_counters();
                break;
            }
            case ProgressStage.SynchronizeData:
            {
                // The SynchronizeData stage stores results as backup statistics, which
                // StatisticsLog reports as the import delta of Import and Export runs.
                progress_stage_import(false, false);
                break;
            }
            case ProgressStage.RestartFailedLoadRunTasks:
            {
                progress_stage_import(true, true);
                progress_stage();
                break;
            }
        }

        // Durations add up over all reports of a stage. Example: two ExportData reports of 30 s
        // and 45 s raise TotalDuration by 75 s. CompareData reports feed SchemaDuration and
        // SynchronizeData reports feed DataDuration, while Mapping, DataValidationFetch and
        // RestartFailedLoadRunTasks add nothing.
        switch (progress.GetStage())
        {
            case ProgressStage.IntermediateRemapping:
            case ProgressStage.Copying:
            case ProgressStage.ExportData:
            {
                var statisticsReport = runReport;
                statisticsReport.SetTotalDuration(statisticsReport.GetTotalDuration() + progress.GetElapsed());
                break;
            }
            case ProgressStage.CompareData:
            {
                var statisticsReport = runReport;
                statisticsReport.SetSchemaDuration(statisticsReport.GetSchemaDuration() + progress.GetElapsed());
                break;
            }
            case ProgressStage.SynchronizeData:
            {
                var statisticsReport = runReport;
                statisticsReport.SetDataDuration(statisticsReport.GetDataDuration() + progress.GetElapsed());
                break;
            }
        }

        ConsoleWrite(progress);
    }

    public JobTracker Jobs() => jobTracker;

    public void EnqueueJob(WorkItemState item) => Jobs().Enqueue(item);

    public void ResetJobs() => Jobs().Reset();

    /// <summary>
    ///     Enqueues work items in batches of 100, notifying the callbacks around each batch.
    /// </summary>
    private async Task EnqueueBatchAsync((WorkItemState, WorkerConnectivity)[] items)
    {
        // Batches hold at most 100 items. Example: 250 items give the slices 0..100, 100..200 and
        // 200..250, each with its own pair of closed and opened callbacks. An empty array runs no
        // callback at all. Each array range creates a new array for its slice.
        var start = 0;
        while (start < items.Length)
        {
            var end = start + 100 < items.Length ? start + 100 : items.Length;
            var batch = items[start..end];
            // The closed handler is awaited before any item of the batch enters the tracker, and
            // the opened handler only after all of them have. A null handler throws here, because
            // Invoke is called on it directly.
            await ConnectivityClosedHandler.Invoke(batch);
            batch.ForEachParallel(enqueue_item);
            await ConnectivityOpenedHandler.Invoke(batch);
            start = end;
        }
    }

    /// <summary>
    /// Stores the caller's connectivity callbacks for EnqueueBatchAsync. The loader gets a copy
    /// whose enqueue callback is EnqueueBatchAsync, so every batch the loader produces lands in
    /// this class's tracker. The item handler and concurrency pass through unchanged, and the
    /// caller's ConnectivityClosed is passed on as the second argument.
    /// </summary>
    private ReplicationCallbacks WrapCallbacks(ReplicationCallbacks callbacks)
    {
        ConnectivityClosedHandler = callbacks.ConnectivityClosed;
        ConnectivityOpenedHandler = callbacks.ConnectivityOpened;
        return new ReplicationCallbacks(EnqueueBatchAsync, callbacks.ConnectivityClosed, callbacks.GetItemHandler(),
            callbacks.GetConcurrency());
    }

    private Func<(WorkItemState, WorkerConnectivity)[], Task> ConnectivityClosedHandler
    {
        get => connectivityClosed;
        set => connectivityClosed = value;
    }

    private Func<(WorkItemState, WorkerConnectivity)[], Task> ConnectivityOpenedHandler
    {
        get => connectivityOpened;
        set => connectivityOpened = value;
    }

    public ReplicationTable[] Tables() => tables;

    public QualifiedName[] TableNames() => tableNames;

    public Dictionary<QualifiedName, int> TableIndexes() => tableIndexes;

    /// <summary>
    /// Comparisons with a null int? are false, so a null index, a negative one and one at or past
    /// the array length all give null. Example: with three tables, 2 returns the last table and 3
    /// returns null.
    /// </summary>
    private ReplicationTable TableAt(int? index)
    {
        if (index >= 0 && index < Tables().Length)
            return Tables()[index.Value];

        return null;
    }

    /// <summary>
    /// Same bounds rule as TableAt, applied to the name array built from the same ordered tables.
    /// </summary>
    private QualifiedName TableNameAt(int? index)
    {
        if (index >= 0 && index < TableNames().Length)
            return TableNames()[index.Value];

        return null;
    }

    /// <summary>
    /// Comes from the loader, not from the length of Tables().
    /// </summary>
    public int TableCount() => loader.GetTableCount();

    /// <summary>
    /// Counts distinct group ids among finished jobs and ignores jobs without a group. Example:
    /// finished jobs in groups 1, 1, 2 and none give 2.
    /// </summary>
    public int FinishedGroupCount() =>
        Jobs().GetFinishedForGroup(null).DistinctBy(a => a.GetJobGroupId()).Count(a => a.GetJobGroupId().HasValue);

    /// <summary>
    /// Counts running single-slice jobs by distinct group id. No HasValue filter applies here, so
    /// all jobs without a group count together as one. Example: groups 3, 3 and none give 2.
    /// </summary>
    public int RunningGroupCount() =>
        Jobs().GetRunningJobs().Where(a => a.Value.IsSingleSliceMode()).DistinctBy(a => a.Value.GetJobGroupId())
            .Count();

    public void StartJob(int jobId) => Jobs().StartJob(jobId);

    /// <summary>
    ///     Completes the job and starts the import or compare that follows it.
    /// </summary>
    public async Task CompleteJobAsync(int jobId, ResultTuple result)
    {
        // For a cancelled result CompleteJob is not called and no follow-up work starts, but the
        // pending decrement below still runs.
        try
        {
            if (!result.Cancelled)
            {
                // When CompleteJob returns null, neither an import nor a compare is started.
                var job = Jobs().CompleteJob(jobId);
                if (job != null)
                {
                    var work_item_type = job.WorkItem.GetWorkItemType();
                    if (work_item_type is WorkItemType.ExportData or WorkItemType.StreamDataIntoRemoteStorage)
                    {
                        // An export is imported only if the target database imports at all. It is then
                        // imported right away when the job compresses its output, or otherwise once
                        // the tracker reports that its group can start.
                        if (Project().GetTargetDatabase().ShouldImport &&
                            (job.WorkItem.ShouldCompress() || Jobs().CanStartGroup(job.GetJobGroupId())))
                            await import_job(job);
                    }
                    else if (work_item_type == WorkItemType.CompareData && Jobs().CanStartGroup(job.GetJobGroupId()))
                    {
                        // A compare step is scheduled only once the tracker reports that the job's
                        // group can start.
                        await compare_job(job);
                    }
                }
            }
        }
        finally
        {
            // Reached for cancelled, unmatched and completed jobs alike, even when the import or
            // compare above throws. Each call therefore decrements the loader's pending count once
            // and signals it.
            loader.DecrementPendingAndSignal();
        }
    }

    /// <summary>
    ///     Applies a metadata section received from a worker to the matching database.
    /// </summary>
    public void ApplyMetadata(DatabaseSnapshot snapshot)
    {
        // A complete snapshot goes to the target database, and any other is looked up by the
        // database name it carries. Each section replaces its part of the model rather than
        // merging into it.
        Database database = (Database)(snapshot.GetIsComplete()
            ? Project().GetTargetDatabase()
            : Project().GetDatabase(snapshot.GetDatabaseName()));
        switch (snapshot.GetSection())
        {
            case MetadataSection.Schemas:
            {
                // Schemas are cleared before the new ones are added, so a snapshot always replaces
                // the whole schema list.
                database.ClearSchemas();
                database.AddSchemas(snapshot.GetSchemas()?.Select(a => a.Name));
                return;
            }
            case MetadataSection.UserDataTypes:
            {
                database.ClearUserDataTypes();
                var userDataTypes = snapshot.GetUserDataTypes();
                // The clear comes before the null check, so a snapshot without user data types
                // leaves the database with none. The sequence, table, index and foreign key
                // sections follow the same pattern.
                if (userDataTypes == null) return;

                ReadOnlySpanExtensions.ForEach<UserDataTypeModel>(userDataTypes,
                    a => database.AddUserDataType((UserDataType)a));
                return;
            }
            case MetadataSection.Sequences:
            {
                database.SequencesClear();
                var sequences = snapshot.GetSequences();
                if (sequences == null) return;

                ReadOnlySpanExtensions.ForEach<SequenceModel>(sequences,
                    a => database.SequenceAdd(a.FromModel(database.Engine.Type)));
                return;
            }
            case MetadataSection.TableNames:
            {
                var tableModels = snapshot.GetTables();
                // A null or empty name list clears every table.
                if (tableModels != null && tableModels.Length != 0)
                {
                    var tableList = new List<Table>();
                    ReadOnlySpanExtensions.ForEach<TableModel>(snapshot.GetTables(), a =>
                    {
                        // Tables are looked up or added by name, and only their file path is taken
                        // from the snapshot; no columns are read in this section.
                        var table = database.GetOrAddTable((QualifiedName)a.Name);
                        table.Name.FilePath = a.Name.FilePath;
                        tableList.Add(table);
                    });
                    // Clearing after the lookups and then re-adding in snapshot order drops tables
                    // that the snapshot no longer names. The remaining tables take the snapshot's
                    // order.
                    database.ClearTables();
                    tableList.ForEach(database.AddTable);
                    return;
                }

                database.ClearTables();
                return;
            }
            case MetadataSection.Tables:
            {
                // Unlike TableNames, this section rebuilds every table from its full model and
                // replaces the existing table objects.
                database.ClearTables();
                var tableModels = snapshot.GetTables();
                if (tableModels == null) return;

                // FromModel receives a factory that creates a column for the database's engine,
                // named by a fixed resource string.
                ReadOnlySpanExtensions.ForEach<TableModel>(tableModels,
                    a => database.AddTable(a.FromModel(database,
                        () => Creator.NewColumn(database.Engine, ResourceStrings.GetString(-1948802776)))));
                return;
            }
            case MetadataSection.IndexInfos:
            {
                database.IndexInfos.Clear();
                var indexes = snapshot.GetIndexes();
                if (indexes == null) return;

                ReadOnlySpanExtensions.ForEach<IndexInfoModel>(indexes,
                    a => database.IndexInfos.Add((TableIndexInfo)a));
                return;
            }
            case MetadataSection.FkInfos:
            {
                database.FkInfos.Clear();
                var foreignKeys = snapshot.GetForeignKeys();
                if (foreignKeys == null) return;

                ReadOnlySpanExtensions.ForEach<FkInfoModel>(foreignKeys,
                    a => database.FkInfos.Add((TableFkInfo)a));
                return;
            }
            case MetadataSection.SingleTable:
            case MetadataSection.SingleTableTarget:
            {
                // Only the first table model is read. The snapshot must carry at least one,
                // because a null or empty array throws here.
                var table = snapshot.GetTables()[0].FromModel(database,
                    () => Creator.NewColumn(database.Engine, ResourceStrings.GetString(-1948802776)));
                if (table != null)
                {
                    // Removing by name before adding replaces an older table of the same name
                    // instead of keeping both.
                    database.RemoveTable(table.Name);
                    database.AddTable(table);
                }

                return;
            }
            case MetadataSection.IncrementsFromTriggers:
            {
                var reference = snapshot.GetOptions();
                // A missing table or column is ignored. Otherwise the column is marked as
                // incrementing.
                var column = database.FindTable(reference.GetTable())?.FindColumn(reference.GetAlias());
                if (column != null)
                    column.Incrementing = true;

                return;
            }
            case MetadataSection.DistributionPolicies:
            {
                var key = snapshot.GetExtras();
                // Sets the table's policy from the extras label and its hash distribution columns
                // from the extras tags. Unknown tables are skipped.
                var table = database.FindTable(key.GetQualifiedName());
                if (table != null)
                {
                    table.DistributionPolicy = key.GetLabel();
                    table.HashDistributionColumns = key.GetTags();
                }

                return;
            }
            default:
                // Any other section value throws, so a new MetadataSection needs its own case
                // here.
                throw new SwitchExpressionException(snapshot.GetSection());
        }
    }

    /// <summary>
    ///     Applies measured table sizes to the project tables and the database model.
    /// </summary>
    public void ApplyTableSizes(TableSizeInformation[] sizes)
    {
        // Sizes arrive per table and partition. Sorting puts each table's unpartitioned entry or
        // first partition before the rest, since nulls sort first and partitions ascend. The first
        // entry overwrites the totals and the following ones add to them. Example: partitions 1, 2
        // and 3 with 100, 50 and 25 records give Records 100, then 150, then 175.
        foreach (var size in sizes.OrderBy(a => a.Name).ThenBy(a => a.Partition))
        {
            var name = size.Name;
            var bytes = size.Bytes;
            var records = size.RecordCount;
            var partition = size.Partition;
            var distribution = size.Distribution;

            var table = Project().FindTable(name);
            if (table != null)
            {
                var settings = table.GetTableSettings();
                // The distribution description is copied only when Helper.AppName matches one
                // particular AppName value.
                if (Helper.AppName == AppName.OmniLoader)
                    settings.DistributionDescription = distribution;

                // A missing partition, or any partition below 2, resets the totals. A partition of
                // 2 or more adds to them.
                if (!partition.HasValue || partition.GetValueOrDefault() < 2)
                {
                    settings.Records = records;
                    settings.Bytes = bytes;
                }
                else
                {
                    settings.Records = MathSimple.AddNullable(settings.Records, records);
                    settings.Bytes = MathSimple.AddNullable(settings.Bytes, bytes);
                }

                // RecordsRun follows the latest running total, so after the last partition it
                // equals the table's full record count.
                settings.RecordsRun = settings.Records;
            }

            var metaTable = Project().FindDatabase(name.DatabaseAlias)?.FindTable(name);
            if (metaTable != null)
            {
                // When the project has no matching table, both values become null even though the
                // database table exists.
                metaTable.Records = table?.GetTableSettings().Records;
                metaTable.Bytes = table?.GetTableSettings().Bytes;
                if (metaTable.Partitioning != null)
                {
                    // A null partition compares false here, so it does not clear the sizes, yet
                    // GetValueOrDefault(1) records it as partition 1.
                    if (partition <= 1)
                        metaTable.Partitioning.ClearSizes();

                    metaTable.Partitioning.AddOrUpdateSize(new PartitionSize(partition.GetValueOrDefault(1), records,
                        bytes));
                }
            }
        }
    }

    public Task ApplyKeyRange(KeyRange range)
    {
        var table = Project().FindTable(range.QualifiedName);
        if (table != null)
        {
            // Key ranges follow the same reset-then-add rule as partitions. Example: segments 1, 2
            // and 3 of 1000, 1000 and 500 records leave RecordsRun at 2500. An unknown table is
            // ignored.
            if (range.SegmentIndex <= 1)
                table.GetTableSettings().RecordsRun = range.SegmentLength;
            else
                table.GetTableSettings().RecordsRun += range.SegmentLength;
        }

        return Task.CompletedTask;
    }

    public Task ApplyWhereClauses(TableReference3 reference)
    {
        // The table must exist in the project, since a missing one throws NullReferenceException.
        // Each resolved clause is passed back through MergeWhereClauses together with the new
        // value, so later calls build on the earlier result.
        var table = Project().FindTable((QualifiedName)reference.GetQualifiedName());
        table.SourceWhereResolved = Helper.MergeWhereClauses(table.SourceWhereResolved, reference.GetTableName());
        table.TargetWhereResolved = Helper.MergeWhereClauses(table.TargetWhereResolved, reference.Alias);
        return Task.CompletedTask;
    }

    public Task SetTableCreationStatus(QualifiedName tableName, TableCreationStatus status)
    {
        // The table must exist, because FindTable's result is used without a check.
        Project().FindTable(tableName).GetProgressCounters().SetStatus(status);
        return Task.CompletedTask;
    }

    private ConcurrentDictionary<QualifiedName, object> DroppedTables() => droppedTables;

    /// <summary>
    /// A plain lookup wrapped in a completed task.
    /// </summary>
    public Task<bool> IsTableDroppedAsync(QualifiedName tableName) =>
        Task.FromResult(DroppedTables().ContainsKey(tableName));

    public Task DropTable(QualifiedName tableName)
    {
        // The name is recorded first, and TryAdd ignores duplicates, so IsTableDroppedAsync
        // reports the table even when it has no project entry. The target table is then removed by
        // the project table's target name.
        DroppedTables().TryAdd(tableName, null);
        var table = Project().FindTable(tableName);
        Project().GetTargetDatabase().RemoveTable(table?.GetTargetName());
        return Task.CompletedTask;
    }

    public Task ApplyDdl(DdlScript script)
    {
        // Enabled scripts apply to the target database and others to the database they name. A
        // database that does not implement IParsingDatabase is skipped, and DDL types other than
        // views, procedures and functions change nothing.
        var database = script.GetIsEnabled()
            ? Project().GetTargetDatabase() as IParsingDatabase
            : Project().GetDatabase(script.GetName()) as IParsingDatabase;
        if (database != null)
        {
            switch (script.GetDdlType())
            {
                case DdlType.Views:
                    // Each kind is cleared before the script's objects are added, which replaces
                    // the earlier set.
                    database.ClearViews();
                    ReadOnlySpanExtensions.ForEach<ViewModel>(script.GetViews(), a => database.AddView((View)a));
                    break;
                case DdlType.Procedures:
                    database.ClearProcedures();
                    ReadOnlySpanExtensions.ForEach<ProcedureModel>(script.GetProcedures(),
                        a => database.AddProcedure((Procedure)a));
                    break;
                case DdlType.Functions:
                    database.ClearFunctions();
                    ReadOnlySpanExtensions.ForEach<FunctionModel>(script.GetFunctions(),
                        a => database.AddFunction((Function)a));
                    break;
            }
        }

        return Task.CompletedTask;
    }

    public void UpdateProgress(TransferStatistics statistics)
    {
        // Statistics whose id the tracker cannot find are dropped. Otherwise the job keeps the
        // latest statistics, and for a multi-slice job the group's parent is refreshed.
        var job = Jobs().FindJob(statistics.WorkItemId);
        if (job != null)
        {
            job.SetCurrentResult(statistics);
            AggregateGroupProgress(job.HasMultipleSlices(), statistics.IdJobGroup);
        }
    }

    public void UpdateProgress(RecordStatistics statistics)
    {
        // Same flow as the TransferStatistics overload, except that the statistics are stored as
        // the job's current table.
        var job = Jobs().FindJob(statistics.WorkItemId);
        if (job != null)
        {
            job.SetCurrentTable(statistics);
            AggregateGroupProgress(job.HasMultipleSlices(), statistics.IdJobGroup);
        }
    }

    /// <summary>
    ///     Sums the progress of all slices of a job group into the group's parent job.
    /// </summary>
    private void AggregateGroupProgress(bool hasMultipleSlices, int? groupId)
    {
        // Only multi-slice jobs with a group id are summed. Example: slices that processed 400,
        // 350 and 250 records set the parent's RecordsProcessed to 1000. Time is not summed; it
        // comes from the parent's own timer.
        if (!hasMultipleSlices || !groupId.HasValue) return;

        var parent = Jobs().FindByGroupId(groupId);
        if (parent == null) return;

        // Related jobs without a slice are left out of the sums.
        var slices = Jobs().GetRelatedJobs(parent.GetJobGroupId()).Where(a => a.GetSlice() != null).ToArray();
        var progress = parent.GetSlice();
        if (progress == null) return;

        progress.RecordsProcessed = slices.Sum(a => a.GetSlice().RecordsProcessed);
        progress.BytesProcessed = slices.Sum(a => a.GetSlice().BytesProcessed);
        progress.TimeTotalMs = parent.Timer.ElapsedMilliseconds;
        progress.SlicesStarted = Jobs().CountRelated(parent.GetJobGroupId());
        // When the parent's slice is record statistics, the equal, added, changed and deleted
        // counts are also summed, from each slice job's current table.
        if (progress is RecordStatistics statistics)
        {
            statistics.EqualRecords = slices.Sum(a => a.GetCurrentTable().EqualRecords);
            statistics.AddedRecords = slices.Sum(a => a.GetCurrentTable().AddedRecords);
            statistics.ChangedRecords = slices.Sum(a => a.GetCurrentTable().ChangedRecords);
            statistics.DeletedRecords = slices.Sum(a => a.GetCurrentTable().DeletedRecords);
        }
    }

    /// <summary>
    /// Keeps a value fetched for validation, per table and side, until the compare
    /// step reads it back through FindValidation.
    /// </summary>
    public Task StoreValidation(ValidationTask task)
    {
        fetchedValidations[(task.GetTableName(), task.IsEnabled())] = task;
        return Task.CompletedTask;
    }

    /// <summary>
    /// Returns the value fetched for the query's table and side, or the query itself when none was.
    /// </summary>
    public Task<ValidationTask> FindValidation(ValidationTask query) =>
        Task.FromResult(fetchedValidations.TryGetValue((query.GetTableName(), query.IsEnabled()), out var found) ? found : query);

    public Task ApplyValidation(ValidationTask task)
    {
        // TryAdd keeps the first value reported for a table and ignores later ones. For TableHash
        // the task's row count value is stored, and for RecordCount a pair of row and byte counts.
        // Both dictionaries are handed to Populate at the end of the run.
        if (task.GetValidation() == DataValidation.TableHash)
            tableHashes.TryAdd(task.GetTableName(), task.GetRowCount());

        if (task.GetValidation() == DataValidation.RecordCount)
            tableCounts.TryAdd(task.GetTableName(), new long?[] { task.GetRowCount(), task.GetByteCount() });

        return Task.CompletedTask;
    }

    public string MessageLog() => messageLog;

    public void MessageLogSet(string value) => messageLog = value;

    /// <summary>
    ///     Track table errors
    /// </summary>
    public ConcurrentDictionary<QualifiedName, MessageCollection> TableErrors() => tableErrors;

    /// <summary>
    ///     Track table warnings
    /// </summary>
    public ConcurrentDictionary<QualifiedName, MessageCollection> TableWarnings() => tableWarnings;

    public int ErrorCount() => errorCount;

    private void ErrorCountSet(int value) => errorCount = value;

    public HashSet<int> FailedTableIndexes() => failedTableIndexes;

    public void AddError(ReplicationRecord record)
    {
        // The name is appended before delegating, so the error reaches both the message log and
        // the error log.
        MessageLogSet(MessageLog() + record.Name);
        AddError((ExtendedStringRecord)record);
    }

    public void AddError(ExtendedStringRecord record)
    {
        ErrorCountSet(ErrorCount() + 1);
        // The record's GetSkipRows value serves as the job id and GetTimeoutSeconds as the table
        // position. A job that is found is marked completed.
        var job = Jobs().FindJob(record.GetSkipRows());
        if (job != null)
            job.SetIsCompleted(true);

        var tableIndex = record.GetTimeoutSeconds();
        QualifiedName tableName = null;
        var table = TableAt(tableIndex);
        // An index outside the table array leaves tableName null, and the error is then logged
        // without a table name.
        if (table != null)
        {
            tableName = table.GetSourceName();
            FailedTableIndexes().Add(tableIndex.Value);
        }

        LogMessage(true, tableName, record.Name, record.GetLabel(), record.GetDescription());
    }

    public void AddWarning(StatusRecord record)
    {
        // Warnings use the same table position field, but they carry no details and leave the
        // error count unchanged.
        var tableName = TableNameAt(record.GetTimeoutSeconds());
        LogMessage(false, tableName, record.Name, record.GetLabel(), null);
    }

    /// <summary>
    ///     Writes an error or warning to its log and stores it with its table.
    /// </summary>
    private void LogMessage(bool isError, QualifiedName tableName, string message, string label, string details)
    {
        // The three local functions run in this order and share these variables. message_prepare
        // fills the title, logger and target dictionary, which message_write and message_store
        // then use.
        string title = null;
        Logger logger = null;
        ConcurrentDictionary<QualifiedName, MessageCollection> messages = null;

        message_prepare();
        message_write();
        message_store();

        void message_prepare()
        {
            // Messages without a table are grouped under QualifiedName.Empty, which also keeps a
            // null key out of the dictionary.
            if (tableName == null)
                tableName = QualifiedName.Empty;

            // A null label falls back to a default caption from the resources.
            var caption = label ?? ResourceStrings.GetString(-1948796851);
            if (isError)
            {
                title = ResourceStrings.GetString(-1948796802) + caption + ResourceStrings.GetString(-1948807411);
                logger = errorLog;
                messages = TableErrors();
                return;
            }

            title = ResourceStrings.GetString(-1948796820) + caption + ResourceStrings.GetString(-1948807411);
            logger = warningLog;
            messages = TableWarnings();
        }

        void message_write()
        {
            // The line format depends on whether a table name is present. Details go only to the
            // debug log, appended to the text.
            var text = !tableName.HasContent()
                ? ResourceStrings.GetString(-1948796900) + message
                : $"{ResourceStrings.GetString(-1948796915)}{tableName}{ResourceStrings.GetString(-1948796868)}{message}";
            logger?.Information(text);
            Helper.DebugLog(title, text + details, null);
        }

        void message_store()
        {
            // An existing collection for the table gets the message appended. Otherwise a new
            // collection holding just this message is stored under the name.
            if (messages.TryGetValue(tableName, out var collection))
            {
                collection.Add(message);
                return;
            }

            collection = new MessageCollection { message };
            messages[tableName] = collection;
        }
    }

    /// <summary>
    ///     Creates the run's log files.
    /// </summary>
    public void LogInitialize(ReplicationSettings settings)
    {
        // For None and MetadataFetch runs no log is created, so all six loggers stay null and
        // later writes are skipped.
        if (Operation() is ReplicationOperation.Invalid or ReplicationOperation.MetadataFetch) return;

        var validationLogName = ResourceStrings.GetString(-1948802781);
        var logSaving = settings.GetLogSaving();
        var startTime = loader.GetStartTime();
        var projectName = Project().GetProjectName();
        // Each logger takes its path from a different settings getter. The error and warning logs
        // share one file name, as do the two data-validation logs, so their paths tell them apart.
        // ConsoleWrite and statistics_model read the same six getters.
        logger_create(ref warningLog, settings.GetStagingPath(), ResourceStrings.GetString(-1948801309));
        logger_create(ref errorLog, settings.GetStagingSchema(), ResourceStrings.GetString(-1948801309));
        logger_create(ref dataWarningLog, settings.GetArchiveName(), validationLogName);
        logger_create(ref dataErrorLog, settings.GetArchivePath(), validationLogName);
        logger_create(ref consoleLog, settings.GetStagingTable(), ResourceStrings.GetString(-1948801447));
        logger_create(ref statisticsLog, settings.GetArchiveSuffix(), ResourceStrings.GetString(-1948801468));

        void logger_create(ref Logger logger, string path, string name)
        {
            // Any earlier logger is disposed first, so calling LogInitialize again does not leave
            // an old file open.
            logger?.Dispose();
            logger = Helper.LoggerGet(path, logSaving, name, startTime, projectName, false);
        }
    }

    public void LogDispose()
    {
        // Setting the fields to null after disposal turns later writes into no-ops and makes a
        // second LogDispose call harmless.
        errorLog?.Dispose();
        warningLog?.Dispose();
        dataWarningLog?.Dispose();
        dataErrorLog?.Dispose();
        statisticsLog?.Dispose();
        consoleLog?.Dispose();
        errorLog = null;
        warningLog = null;
        dataWarningLog = null;
        dataErrorLog = null;
        statisticsLog = null;
        consoleLog = null;
    }

    /// <summary>
    ///     Logs the data validation failure.
    /// </summary>
    /// <param name="invalidated">The invalidated table data.</param>
    public Task LogDataValidationFailure(TableDescriptor invalidated)
    {
        // Returns early when neither data-validation log exists, so nothing is formatted in runs
        // without logs.
        if (dataWarningLog == null && dataErrorLog == null) return Task.CompletedTask;

        var result = new StringBuilder(512);
        if (invalidated.GetTableName().HasContent())
        {
            result.Append(invalidated.GetTableName());

            // Start and end index are added only when positive, so a value of 0 adds no bound to
            // the line.
            if (invalidated.GetStartIndex() > 0)
                result.Append($"{ResourceStrings.GetString(-1948801432)}{invalidated.GetStartIndex()}");

            if (invalidated.GetEndIndex() > 0)
                result.Append($"{ResourceStrings.GetString(-1948801516)}{invalidated.GetEndIndex()}");
        }

        // The filter is appended after three text replacements whose patterns come from the
        // resources.
        if (invalidated.GetFilter().HasContent())
            result.Append($"{ResourceStrings.GetString(-1948801532)}{invalidated.GetFilter()
                .Replace(ResourceStrings.GetString(-1948804375), ResourceStrings.GetString(-1948801474))
                .Replace(ResourceStrings.GetString(-1948801486), ResourceStrings.GetString(-1948801494))
                .Replace(ResourceStrings.GetString(-1948801059), ResourceStrings.GetString(-1948801067))}");

        result.AppendLine();
        // The alias goes on its own line after the table line.
        result.AppendLine(invalidated.Alias);

        var value = result.ToString();
        if (value.Length > 0)
        {
            // Included tables go to the data error log, and all others go to the data warning log.
            if (invalidated.IsIncluded())
                dataErrorLog?.Information(value);
            else
                dataWarningLog?.Information(value);
        }

        return Task.CompletedTask;
    }

    /// <summary>
    ///     String contents to use as output of the report
    /// </summary>
    public StringBuilder ReplicationConsoleOutput() => consoleOutput;

    public void ConsoleWrite(string Line, bool NewLine)
    {
        // Every line goes to three places: the console, the console log and the in-memory report
        // buffer. With NewLine, the log entry gets an explicit line break to match what the
        // console and buffer receive.
        if (NewLine)
        {
            Console.WriteLine(Line);
            consoleLog?.Information(Line + Environment.NewLine);
            ReplicationConsoleOutput().AppendLine(Line);
        }
        else
        {
            Console.Write(Line);
            consoleLog?.Information(Line);
            ReplicationConsoleOutput().Append(Line);
        }
    }

    public void ConsoleWrite(ProgressStageHolder Progress)
    {
        // The timestamp format and separator come from the resources. No line break is written, so
        // the following ProgressReport output finishes the same line.
        var line = DateTime.Now.ToString(ResourceStrings.GetString(-1948801080)) +
                   ResourceStrings.GetString(-1948801025);
        ConsoleWrite(line, NewLine: false);
        ConsoleWrite(ProgressSubStage ?? string.Empty, NewLine: false);
    }

    public void ConsoleWrite(ProgressReport Event)
    {
        // On success the result text is a fixed resource text. On failure it is another resource
        // text followed by the error message, and it ends the line started by the earlier progress
        // writes.
        var worker_time = Event.GetElapsed().HumanizeSingle();
        var worker_log = Event.GetResult().Ok
            ? ResourceStrings.GetString(-1948801049)
            : ResourceStrings.GetString(-1948801039) + Event.GetResult().ErrorMessage;
        ConsoleWrite(ResourceStrings.GetString(-1948806291) + worker_time + ResourceStrings.GetString(-1948801128),
            false);
        ConsoleWrite(worker_log, true);
    }

    public void ConsoleWrite(ProjectRunReport progress)
    {
        // Metadata fetch runs print no report.
        if (Operation() == ReplicationOperation.MetadataFetch) return;

        // The whole report is built first and written with a single call, so it reaches the
        // console log as one entry.
        var result = new StringBuilder(2048);
        result.AppendLine(ResourceStrings.GetString(-1948801133));
        result.Append(ResourceStrings.GetString(-1948801203));
        result.AppendLine($"{progress.GetStatusText()}");

        var tables_count = progress.GetTotalTableCount();
        result.AppendLine($"{ResourceStrings.GetString(-1948806954)}{tables_count}");

        // Conversion projects show bytes and records processed. Other project types show
        // processed, equal, added, changed and deleted records.
        if (Project().GetProjectType() == ReplicationProjectType.Conversion)
        {
            result.AppendLine(
                $"{ResourceStrings.GetString(-1948801155)}{Helper.ByteUnitSizeCombined((double)progress.GetBytesProcessed(), 1)}");
            result.AppendLine(
                $"{ResourceStrings.GetString(-1948801165)}{Helper.SizeToSizeUnitCombined((double)progress.GetProcessedRecords(), 1)}");
        }
        else
        {
            result.AppendLine(
                $"{ResourceStrings.GetString(-1948801181)}{Helper.PluralizeN(progress.GetProcessedRecords(), ResourceStrings.GetString(-1948801261))}{ResourceStrings.GetString(-1948801280)}{Helper.Pluralize((long)tables_count, ResourceStrings.GetString(-1948804431))}");
            result.AppendLine(
                $"{ResourceStrings.GetString(-1948801221)}{Helper.PluralizeN(progress.GetEqualRecords(), ResourceStrings.GetString(-1948801261))}");
            result.AppendLine(
                $"{ResourceStrings.GetString(-1948801240)}{Helper.PluralizeN(progress.GetAddedRecords(), ResourceStrings.GetString(-1948801261))}");
            result.AppendLine(
                $"{ResourceStrings.GetString(-1948801827)}{Helper.PluralizeN(progress.GetChangedRecords(), ResourceStrings.GetString(-1948801261))}");
            result.AppendLine(
                $"{ResourceStrings.GetString(-1948801844)}{Helper.PluralizeN(progress.GetDeletedRecords(), ResourceStrings.GetString(-1948801261))}");

            result.AppendLine(ResourceStrings.GetString(-1948801133));

            // Import and Export runs add a second block with the extracted records and the
            // data-level changes.
            var is_import_export_report = Operation() is
                ReplicationOperation.Import or ReplicationOperation.Export;
            if (is_import_export_report)
            {
                result.AppendLine(
                    $"{ResourceStrings.GetString(-1948801853)}{Helper.PluralizeN(progress.GetExtractedRecords(), ResourceStrings.GetString(-1948801261))}{ResourceStrings.GetString(-1948801280)}{Helper.Pluralize((long)tables_count, ResourceStrings.GetString(-1948804431))}");
                result.AppendLine(
                    $"{ResourceStrings.GetString(-1948801240)}{Helper.PluralizeN(progress.GetDataAddedRecords(), ResourceStrings.GetString(-1948801261))}");
                result.AppendLine(
                    $"{ResourceStrings.GetString(-1948801827)}{Helper.PluralizeN(progress.GetDataChangedRecords(), ResourceStrings.GetString(-1948801261))}");
                result.AppendLine(
                    $"{ResourceStrings.GetString(-1948801844)}{Helper.PluralizeN(progress.GetDataDeletedRecords(), ResourceStrings.GetString(-1948801261))}");

                result.AppendLine(ResourceStrings.GetString(-1948801133));
            }
        }

        result.AppendLine($"{ResourceStrings.GetString(-1948801811)}{progress.GetPriority()}");
        result.AppendLine(ResourceStrings.GetString(-1948801133));

        // file_size holds records per second. Rates are printed only when it is a positive number,
        // and the byte rate also needs a positive bytes-per-second value.
        var file_size = progress.GetRecordsPerSecond();
        // Durations without a value are left out, except the cleanup duration, which is always
        // printed.
        if (HumanizerHelper.HasValue(progress.GetTotalDuration()))
            result.AppendLine(ResourceStrings.GetString(-1948801891) +
                              HumanizerHelper.HumanizeSimple(progress.GetTotalDuration()));

        if (HumanizerHelper.HasValue(progress.GetSchemaDuration()))
            result.AppendLine(ResourceStrings.GetString(-1948801916) +
                              HumanizerHelper.HumanizeSimple(progress.GetSchemaDuration()));

        if (HumanizerHelper.HasValue(progress.GetDataDuration()))
            result.AppendLine(ResourceStrings.GetString(-1948801879) +
                              HumanizerHelper.HumanizeSimple(progress.GetDataDuration()));

        result.AppendLine(ResourceStrings.GetString(-1948801969) +
                          HumanizerHelper.HumanizeSimple(progress.GetCleanupDuration()));
        if (!double.IsNaN(file_size) && file_size > 0)
        {
            result.AppendLine(ResourceStrings.GetString(-1948801165) + Helper.SizeToSizeUnitCombined(file_size, 1) +
                              ResourceStrings.GetString(-1948801926));
            if (progress.GetBytesPerSecond() > 0)
                result.AppendLine(ResourceStrings.GetString(-1948801155) +
                                  Helper.ByteUnitSizeCombined(progress.GetBytesPerSecond(), 1) +
                                  ResourceStrings.GetString(-1948801926));
        }

        result.AppendLine(ResourceStrings.GetString(-1948801133));
        ConsoleWrite(result.ToString(), NewLine: false);

        // Each of the six configured log paths is listed with its size, but only when the path is
        // set and the file exists.
        log_file_size(ResourceStrings.GetString(-1948801948), Project().GetOptions().GetArchiveName());
        log_file_size(ResourceStrings.GetString(-1948802022), Project().GetOptions().GetStagingSchema());
        log_file_size(ResourceStrings.GetString(-1948802038), Project().GetOptions().GetArchivePath());
        log_file_size(ResourceStrings.GetString(-1948801994), Project().GetOptions().GetStagingPath());
        log_file_size(ResourceStrings.GetString(-1948802016), Project().GetOptions().GetArchiveSuffix());
        log_file_size(ResourceStrings.GetString(-1948801581), Project().GetOptions().GetStagingTable());

        // A null line with NewLine ends the report with an empty line on all three outputs.
        ConsoleWrite(null, true);
    }

    /// <summary>
    ///     Writes the run statistics as JSON to the statistics log.
    /// </summary>
    public void StatisticsLog(ProjectRunReport report)
    {
        // Nothing is built when no statistics log exists.
        if (statisticsLog == null) return;

        var json_root = new Dictionary<string, object>();
        var fragment = new Dictionary<string, object>
        {
            { ResourceStrings.GetString(-1948801539), report.GetSourceTableCount() },
            { ResourceStrings.GetString(-1948801560), report.GetTotalTableCount() },
            { ResourceStrings.GetString(-1948801643), report.GetSuccessfulTableCount() },
            { ResourceStrings.GetString(-1948801657), report.GetErrorTableCount() },
            { ResourceStrings.GetString(-1948801613), report.GetRecordCount() },
            { ResourceStrings.GetString(-1948801698), report.GetSourceBytes() }
        };
        fragment.Add(ResourceStrings.GetString(-1948801713), report.GetCleanupDuration().TotalSeconds);
        // The summary adds either conversion or replication fields. Because of the else-if, a
        // project type that reports both gets only the conversion fields.
        if (Project().GetProjectType().HasConversion())
        {
            fragment.Add(ResourceStrings.GetString(-1948801670), report.GetTotalDuration().TotalSeconds);
            fragment.Add(ResourceStrings.GetString(-1948801692), report.GetProcessedRecords());
            fragment.Add(ResourceStrings.GetString(-1948801773), report.GetRecordsPerSecond());
            fragment.Add(ResourceStrings.GetString(-1948801741), report.GetBytesProcessed());
            fragment.Add(ResourceStrings.GetString(-1948796200), report.GetBytesPerSecond());
        }
        else if (Project().GetProjectType().HasReplication())
        {
            fragment.Add(ResourceStrings.GetString(-1948796162), report.GetSchemaDuration().TotalSeconds);
            fragment.Add(ResourceStrings.GetString(-1948796186), report.GetRecordsPerSecond());
            fragment.Add(ResourceStrings.GetString(-1948796283), report.GetProcessedRecords());
            fragment.Add(ResourceStrings.GetString(-1948796236), report.GetEqualRecords());
            fragment.Add(ResourceStrings.GetString(-1948796256), report.GetAddedRecords());
            fragment.Add(ResourceStrings.GetString(-1948796340), report.GetChangedRecords());
            fragment.Add(ResourceStrings.GetString(-1948796294), report.GetDeletedRecords());

            var is_import_export = Operation() is ReplicationOperation.Import or ReplicationOperation.Export;
            if (is_import_export)
            {
                fragment.Add(ResourceStrings.GetString(-1948796320), report.GetDataDuration().TotalSeconds);
                fragment.Add(ResourceStrings.GetString(-1948796407), report.GetDataRecordsPerSecond());
                fragment.Add(ResourceStrings.GetString(-1948796374), report.GetExtractedRecords());
                fragment.Add(ResourceStrings.GetString(-1948795941), report.GetDataAddedRecords());
                fragment.Add(ResourceStrings.GetString(-1948795967), report.GetDataChangedRecords());
                fragment.Add(ResourceStrings.GetString(-1948795927), report.GetDataDeletedRecords());
            }
        }

        // The outcome field holds one resource text for a Perfect run and another for any other
        // outcome.
        fragment.Add(ResourceStrings.GetString(-1948796015), report.GetRunOutcome() == ProjectRunOutcome.Perfect
            ? ResourceStrings.GetString(-1948795973)
            : ResourceStrings.GetString(-1948796026));
        fragment.Add(ResourceStrings.GetString(-1948795991), report.GetStatusText());
        if (report.ErrorMessage.HasContent())
            fragment.Add(ResourceStrings.GetString(-1948796079), report.ErrorMessage);

        var details_text = new List<Dictionary<string, object>>();
        // Selected tables are deduplicated by name and unnamed tables are skipped, so each table
        // appears once in the details.
        foreach (var table in Project().GetSelectedTables().DistinctBy(a => a.GetSourceName()))
        {
            if (table.GetSourceName() == null) continue;

            // A missing transfer statistics object is replaced with a new one, so in that case the
            // conversion details show its default values.
            var stage_statistics = table.GetProgressCounters().GetResult() ?? new TransferStatistics();

            // A table counts as successful when no error collection is keyed by its name.
            var detail = new Dictionary<string, object>
            {
                { ResourceStrings.GetString(-1948796094), table.GetSourceName().Parent },
                { ResourceStrings.GetString(-1948796041), table.GetSourceName().Name },
                { ResourceStrings.GetString(-1948796054), table.GetTargetName()?.Parent },
                { ResourceStrings.GetString(-1948796139), table.GetTargetName()?.Name },
                { ResourceStrings.GetString(-1948796154), TableErrors().All(a => a.Key != table.GetSourceName()) }
            };

            // This switch matches the exact project type, so types other than Conversion and
            // Replication get only the name and success fields.
            switch (Project().GetProjectType())
            {
                case ReplicationProjectType.Conversion:
                    detail.Add(ResourceStrings.GetString(-1948801670), stage_statistics.TimeTotalSec);
                    detail.Add(ResourceStrings.GetString(-1948801741), stage_statistics.BytesProcessed);
                    detail.Add(ResourceStrings.GetString(-1948796200), stage_statistics.BytesReadPerSecond);
                    detail.Add(ResourceStrings.GetString(-1948801692), stage_statistics.RecordsProcessed);
                    detail.Add(ResourceStrings.GetString(-1948801773), stage_statistics.RecordsPerSecond);
                    detail.Add(ResourceStrings.GetString(-1948796102), stage_statistics.TimeCopyToRemoteMs);
                    // Insert time is written only when it is positive.
                    if (stage_statistics.TimeInsertFromRemoteMs > 0)
                        detail.Add(ResourceStrings.GetString(-1948796708), stage_statistics.TimeInsertFromRemoteMs);
                    break;
                case ReplicationProjectType.Replication:
                {
                    detail.Add(ResourceStrings.GetString(-1948796734), table.GetComparisonStats().TimeTotalSec);

                    var import_statistics = table.GetComparisonStats();
                    detail.Add(ResourceStrings.GetString(-1948796162), import_statistics.TimeTotalSec);
                    detail.Add(ResourceStrings.GetString(-1948796186), import_statistics.RecordsPerSecond);
                    detail.Add(ResourceStrings.GetString(-1948796683), import_statistics.RecordsTotal);
                    detail.Add(ResourceStrings.GetString(-1948796236), import_statistics.EqualRecords);
                    detail.Add(ResourceStrings.GetString(-1948796256), import_statistics.AddedRecords);
                    detail.Add(ResourceStrings.GetString(-1948796340), import_statistics.ChangedRecords);
                    detail.Add(ResourceStrings.GetString(-1948796294), import_statistics.DeletedRecords);
                    detail.Add(ResourceStrings.GetString(-1948796701), import_statistics.FailedRecords);

                    var is_import_export_process =
                        Operation() is ReplicationOperation.Import or ReplicationOperation.Export;
                    if (is_import_export_process)
                    {
                        var import_delta_statistics = table.GetComparisonStatsBackup();
                        // The rate divides the total changes by the seconds through
                        // MathSimple.Div.
                        var added_and_changed = import_delta_statistics.GetTotalChanges();
                        detail.Add(ResourceStrings.GetString(-1948796320), import_delta_statistics.TimeTotalSec);
                        detail.Add(ResourceStrings.GetString(-1948796407),
                            MathSimple.Div((double)added_and_changed, import_delta_statistics.TimeTotalSec));
                        detail.Add(ResourceStrings.GetString(-1948796792), added_and_changed);
                        detail.Add(ResourceStrings.GetString(-1948795941), import_delta_statistics.AddedRecords);
                        detail.Add(ResourceStrings.GetString(-1948795967), import_delta_statistics.ChangedRecords);
                        detail.Add(ResourceStrings.GetString(-1948795927), import_delta_statistics.DeletedRecords);
                        detail.Add(ResourceStrings.GetString(-1948796752), import_delta_statistics.FailedRecords);
                    }

                    break;
                }
            }

            // Error messages are attached only when the table has a non-empty collection.
            TableErrors().TryGetValue(table.GetSourceName(), out var table_error_messages);
            if (table_error_messages != null && table_error_messages.Length > 0)
                detail.Add(ResourceStrings.GetString(-1948805228), table_error_messages);

            details_text.Add(detail);
        }

        // The root holds two entries, the summary fragment and the list of table details. It is
        // serialized with indentation, then written to both the statistics log and the debug log.
        json_root.Add(ResourceStrings.GetString(-1948796833), fragment);
        json_root.Add(ResourceStrings.GetString(-1948804099), details_text);
        var statistics_json = json_root.ToJson(JsonHelper.OptionsIndented);

        statisticsLog.Information(statistics_json);

        Helper.DebugLog(statistics_json, null, null);
    }

    /// <summary>
    ///     Resulting file size in bytes
    /// </summary>
    public long StatisticsFileSizeGet() => fileSize;

    public long StatisticsCompressedFileSizeGet() => compressedFileSize;

    public void AddCompressedFileSize(long bytes)
    {
        Interlocked.Add(ref compressedFileSize, bytes);
    }

    public void AddFileSize(long bytes)
    {
        Interlocked.Add(ref fileSize, bytes);
    }

    public ulong ProgressTaskIdAdd(ulong taskId)
    {
        // Reserves a block of taskId consecutive ids. Interlocked.Add returns the counter after
        // the addition, so subtracting taskId gives the first id of the block. Example: with the
        // counter at 1, adding 5 returns 1 and leaves 6, and adding 3 next returns 6 and leaves 9.
        var result = Interlocked.Add(ref nextTaskId, taskId);
        // The loader receives the counter's current value.
        loader.SetTransferredBytes(nextTaskId);
        return result - taskId;
    }

    /// <summary>
    ///     Gets the time elapsed since the loader started.
    /// </summary>
    public TimeSpan TimeSinceStart()
    {
        var utcNow = DateTime.UtcNow;
        // Without a loader the start is taken as now, so the result is about zero. The start time
        // is converted to UTC so that local time offsets do not skew the difference.
        var startTime = loader == null ? DateTime.UtcNow : loader.GetStartTime().ToUniversalTime();
        return utcNow - startTime;
    }

    public TimeSpan Elapsed() => loader?.GetElapsed() ?? TimeSpan.Zero;

    public string ReplicationJobLinks() => jobLinks;

    public void ReplicationJobLinksSet(string value) => jobLinks = value;

    /// <summary>
    ///     Gets or sets the display settings function.
    /// </summary>
    public Func<ReplicationOptions2, Result> LogSettingsDelegate
    {
        get => logSettingsDelegate;
        set => logSettingsDelegate = value;
    }

    /// <summary>
    ///     Runs the specified tables
    /// </summary>
    public Task Run(TableSelection table_selection, QualifiedName[] TableNames,
        bool replicate_transactions_only_starting_with_us_run)
    {
        // Delegates directly to the loader for the given selection and names. Unlike Run(), it
        // neither builds statistics nor saves a record.
        return loader.ExecuteAsync(table_selection, TableNames,
            replicate_transactions_only_starting_with_us_run);
    }

    public void Cancel()
    {
        // Clears both the tracker and the loader's queue. Run calls this after the loader returns.
        ResetJobs();
        loader.ResetQueue();
    }

    private ProjectRunReport statistics_model()
    {
        // The first non-null of the six configured log paths decides the report's Tag, which holds
        // that path's directory.
        var output_path = Project().GetOptions().GetStagingTable() ?? Project().GetOptions().GetArchiveSuffix() ??
                          Project().GetOptions().GetArchiveName() ?? Project().GetOptions().GetStagingSchema() ??
                          Project().GetOptions().GetArchivePath() ?? Project().GetOptions().GetStagingPath() ??
                          string.Empty;

        var statistics_model = new ProjectRunReport(WorkerId(), Project(), Operation());
        // A new identifier is generated for every run.
        statistics_model.SetRunUuid(Guid.NewGuid());
        statistics_model.SetSummary(ReplicationJobLinks());
        statistics_model.SetStartTime(loader.GetStartTime());
        statistics_model.SetEndTime(DateTime.Now);
        statistics_model.Tag = Path.GetDirectoryName(output_path);
        // Registering the model as project extra info is what lets Run store it in the run record.
        Project().SetExtraInfo(statistics_model);
        // Telemetry is sent here, at the start, before the loader runs.
        statistics_model.SendTelemetry();
        return statistics_model;
    }

    private void statistics_update(Stopwatch stopwatch, ProjectRunReport statistics_model,
        ResultTuple perform_result)
    {
        // The job concurrency is stored as the report's priority and the stopwatch time as its
        // cleanup duration. The three durations that ProgressUpdate summed are copied from
        // runReport.
        statistics_model.SetPriority(Jobs().GetConcurrency());
        statistics_model.SetCleanupDuration(stopwatch.Elapsed);
        statistics_model.SetTotalDuration(runReport.GetTotalDuration());
        statistics_model.SetSchemaDuration(runReport.GetSchemaDuration());
        statistics_model.SetDataDuration(runReport.GetDataDuration());
        // Populate receives the result, the loader's previous stage, the tables and all the
        // collected errors, warnings, hashes and counts.
        statistics_model.Populate(perform_result, loader.GetPreviousStage(), Tables(), TableErrors(),
            TableWarnings(), tableHashes, tableCounts);
        // The console report and JSON log must be written before LogDispose, because disposal sets
        // the loggers to null and any later writes would be dropped.
        ConsoleWrite(statistics_model);
        StatisticsLog(statistics_model);
        LogDispose();
        // The finish event is skipped when Helper.AppName matches one particular AppName value.
        if (Helper.AppName != AppName.Transport)
            statistics_model.SendRunFinishEvent(DateTime.Now, null);
    }

    private void progress_counters()
    {
        // The totals are rebuilt from zero each time, and a null RecordsRun or BytesRun counts as
        // 0. Example: tables with 100, null and 50 records give 150.
        ProgressRecordsTotalSet(0);
        ProgressBytesTotalSet(0);
        foreach (var table in Tables())
        {
            ProgressRecordsTotalSet(ProgressRecordsTotalGet() +
                                    table.GetTableSettings().RecordsRun.GetValueOrDefault());
            ProgressBytesTotalSet(ProgressBytesTotalGet() +
                                  table.GetTableSettings().BytesRun.GetValueOrDefault());
        }
    }

    private void progress_stage()
    {
        // Makes two passes over the finished jobs: the first zeroes the counters of every table
        // they touch, and the second adds each job's figures. Rebuilding from zero on every update
        // keeps repeated calls from counting a job twice, while several jobs of one table still
        // add up. Example: two finished export slices of 300 and 200 records leave 500 after each
        // call.
        var items = Jobs().GetFinishedForGroup(null);
        foreach (var Item in items)
        {
            if (Item.GetRunTableId() == null) continue;

            // Tables are indexed by position with the job's run table id. Each touched table must
            // already have transfer statistics.
            var host_table = Tables()[Item.GetRunTableId().Value];
            var work_item_type = Item.WorkItem.GetWorkItemType();
            switch (work_item_type)
            {
                case WorkItemType.ExportData:
                case WorkItemType.LoadTableData:
                case WorkItemType.StreamDataIntoRemoteStorage:
                {
                    host_table.GetProgressCounters().GetResult().RecordsProcessed = 0;
                    host_table.GetProgressCounters().GetResult().BytesProcessed = 0;
                    host_table.GetProgressCounters().GetResult().TimeTotalMs = 0;
                    host_table.GetProgressCounters().GetResult().TimeCopyToRemoteMs = 0;
                    break;
                }
                case WorkItemType.ImportData:
                {
                    host_table.GetProgressCounters().GetResult().TimeInsertFromRemoteMs = 0;
                    break;
                }
            }
        }

        foreach (var Item in items)
        {
            if (Item.GetRunTableId() == null) continue;

            var host_table = Tables()[Item.GetRunTableId().Value];
            var table = Project().GetTargetDatabase().FindTable(host_table.GetTargetName());
            var work_item_type = Item.WorkItem.GetWorkItemType();
            switch (work_item_type)
            {
                case WorkItemType.ExportData:
                case WorkItemType.LoadTableData:
                case WorkItemType.StreamDataIntoRemoteStorage:
                {
                    var worker_progress = Item.GetSlice();
                    host_table.GetProgressCounters().GetResult().RecordsProcessed +=
                        worker_progress.RecordsProcessed;
                    host_table.GetProgressCounters().GetResult().BytesProcessed +=
                        worker_progress.BytesProcessed;
                    host_table.GetProgressCounters().GetResult().TimeTotalMs +=
                        worker_progress.TimeTotalMs;
                    // The copy time comes from the job's own timer, not from the slice statistics.
                    host_table.GetProgressCounters().GetResult().TimeCopyToRemoteMs +=
                        Item.Timer.ElapsedMilliseconds;
                    // Without a matching target table the model update is skipped, and continue
                    // moves on to the next job.
                    if (table == null) continue;

                    // The target table's Records and Bytes follow the running totals, so they
                    // reflect every job processed so far in this pass.
                    table.Records = host_table.GetProgressCounters().GetResult().RecordsProcessed;
                    table.Bytes = host_table.GetProgressCounters().GetResult().BytesProcessed;
                    break;
                }
                case WorkItemType.ImportData:
                {
                    host_table.GetProgressCounters().GetResult().TimeInsertFromRemoteMs +=
                        Item.Timer.ElapsedMilliseconds;
                    break;
                }
            }
        }
    }

    private void progress_stage_import(bool IgnoreMissing, bool RestartTasks)
    {
        // Only finished jobs that have record statistics and a run table id are used.
        var structs = Jobs().GetFinishedForGroup(null);
        foreach (var result in structs)
        {
            if (result.GetCurrentTable() == null) continue;

            var DestinationTableIndex = result.GetRunTableId();
            if (DestinationTableIndex == null) continue;

            var host_table = Tables()[DestinationTableIndex.Value];
            // With IgnoreMissing, the statistics are cloned into the table's comparison stats and
            // RecordsRun is set to the total changes. Without it, the same object is stored as the
            // backup statistics, which StatisticsLog reads for the import delta.
            if (IgnoreMissing)
            {
                host_table.SetComparisonStats(result.GetCurrentTable().Clone());
                host_table.GetTableSettings().RecordsRun = result.GetCurrentTable().GetTotalChanges();
                Jobs().GetRelatedJobs(result.GetJobGroupId());
                if (RestartTasks == false)
                    continue;
            }
            else
            {
                host_table.SetComparisonStatsBackup(result.GetCurrentTable());
            }
        }
    }

    private void enqueue_item((WorkItemState, WorkerConnectivity) item)
    {
        // Only the work item is queued; the connectivity part of the pair is used only by the
        // callbacks.
        Jobs().Enqueue(item.Item1);
    }

    /// <summary>
    ///     Imports the data exported by the job, one remote storage path at a time.
    /// </summary>
    private async Task import_job(WorkItemContext job)
    {
        // The table is found by position with the job's run table id, which must have a value.
        var table = Tables()[job.GetRunTableId().Value];
        var partition = job.WorkItem.GetRecordPartition();
        // A compressed job with a remote storage path is split at a resource separator into
        // several paths. Otherwise an array with one null entry still runs a single import, with a
        // null path.
        var paths = job.WorkItem.ShouldCompress() && job.WorkItem.GetRemoteStoragePath().HasContent()
            ? job.WorkItem.GetRemoteStoragePath().SplitSimple(ResourceStrings.GetString(-1948802764))
            : new string[1];
        // Imports are awaited one after another, in path order.
        foreach (var path in paths)
            await ImportPlanner.StartImport(loader.GetSourceDatabases(), loader.GetDatabase(), table, partition, path,
                loader.GetStartTime(), loader.GetActionContext());
    }

    /// <summary>
    ///     Schedules the compare and sanitize step of the job.
    /// </summary>
    private async Task compare_job(WorkItemContext job)
    {
        var compareTask = job.WorkItem.GetCompareData();
        // A queued job for the group must exist, because its current table statistics become the
        // compare task's runner.
        compareTask.Runner = Jobs().FindQueuedByParentId(job.GetJobGroupId()).GetCurrentTable();
        await CompareSanitizeScheduler.ScheduleCompareSanitize(compareTask, loader.GetActionContext());
    }

    private void log_file_size(string title, string path)
    {
        // Unset paths and files that do not exist print nothing.
        if (path.IsNullOrWhiteSpace()) return;

        var file = new FileInfo(path);
        if (file.Exists)
        {
            // The title, size and unit go out in one write, then the path in a second write that
            // ends the line.
            var (size, unit) = Helper.ByteUnitSize((double)file.Length, 1);
            ConsoleWrite(
                $"{title}{ResourceStrings.GetString(-1948806291)}{size}{ResourceStrings.GetString(-1948806353)}{unit}{ResourceStrings.GetString(-1948807411)}",
                false);
            ConsoleWrite(ResourceStrings.GetString(-1948801025) + path, true);
        }
    }
}
