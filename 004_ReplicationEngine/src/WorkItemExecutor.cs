/*
 * Runs one work item at a time by sending it to the handler for its type and passing itself along,
 * so handlers can find databases by alias and report progress and errors through the shared
 * ChangeWriter. SetDatabases must run before any handler looks up a database, because the lookup
 * throws while the alias map is empty. ExecuteWorkItem holds the running item in CurrentWorkItem,
 * so log records carry its retry count and source slice, and clears it afterwards. When the
 * constructor's cancellation token fires, the running command on every known database is
 * cancelled, and most log methods stop writing. The pause, reconnect and cancelling flags are
 * plain fields that callers set and read.
 */
using System.Runtime.CompilerServices;
using System.Text;
using Meta;
using Meta.Interfaces;
using Util;
using Util.Extensions;
using WorkItems = ReplicationEngine.WorkItems;
using FullConvertConsole;
using Helper = Util.Helper;

public sealed class WorkItemExecutor
{
    /// <summary>
    /// Backs CurrentWorkItem. It is non-null only while ExecuteWorkItem runs, because it is set on
    /// entry and cleared in its finally block.
    /// </summary>
    private WorkItemState? workPackage;
    /// <summary>
    /// Backs CurrentDatabase. It is kept apart from the alias map, so it cannot be found by alias
    /// unless it was also in the list given to SetDatabases.
    /// </summary>
    private IDatabase? localRepo;
    /// <summary>
    /// Keyed by each database's alias with the default ordinal string comparer, so "Src" and "src"
    /// are different aliases.
    /// </summary>
    private readonly Dictionary<string, IDatabase> dbs = new();
    private readonly ChangeWriter changeWriter;
    private readonly Guid sessionId;
    private readonly int localTrkId;
    private readonly CancellationToken cancellationToken;
    
    private bool paused;
    private bool reconnectNeeded;
    private bool cancelling;
    
    public WorkItemExecutor(Guid sessionId, int localTrkId, ChangeWriter changeWriter, CancellationToken ct)
    {
        this.sessionId = sessionId;
        this.localTrkId = localTrkId;
        this.changeWriter = changeWriter;
        cancellationToken = ct;
        // If the token is already cancelled, Register runs the callback at once. At that point no
        // databases are set, so there is nothing to cancel yet.
        GetCancellationToken().Register(OnCancellationRequested);
    }
    
    public IReadOnlyCollection<IDatabase> GetDatabases() => dbs.Values;
    public IDatabase? CurrentDatabase
    {
        get => localRepo;
        set => localRepo = value;
    }

    /// <summary>
    /// Sets the current database first and then rebuilds the map. A duplicate alias makes
    /// Dictionary.Add throw, which leaves the map partly filled. For example, two databases both
    /// aliased "src" would keep only the first.
    /// </summary>
    public void SetDatabases(IEnumerable<IDatabase> databases, IDatabase localRepoDatabase)
    {
        CurrentDatabase = localRepoDatabase;
        dbs.Clear();
        databases.ForEach(AddAlias);
        return;

        void AddAlias(IDatabase db) => dbs.Add(db.Name.DatabaseAlias, db);
    }

    public IDatabase GetDatabaseFor(QualifiedName name) => GetDatabaseByAlias(name.DatabaseAlias);

    /// <summary>
    /// The two failures are told apart so the error says whether the session has no databases at
    /// all or only lacks this alias.
    /// </summary>
    public IDatabase GetDatabaseByAlias(string alias)
    {
        if (dbs.Count == 0)
            throw new Exception("Session contains no database instances. The session either failed or is not fully ready.");

        if (!dbs.TryGetValue(alias, out var db))
            throw new Exception($"No database instance with alias {alias} was found.");

        return db;
    }
    public WorkItemState? CurrentWorkItem
    {
        get => workPackage;
        private set => workPackage = value;
    }
    /// <summary>
    /// Gives 0 when no item is running. Log records written between items therefore carry 0.
    /// </summary>
    public int GetWorkItemNumber() => CurrentWorkItem?.GetRetryCount() ?? 0;
    public int? GetWorkItemOffset() => CurrentWorkItem?.GetSourceSlice();

    /// <summary>
    /// Turns any handler outcome into a ResultTuple. Exceptions thrown while building the handler
    /// call, such as an accessor like GetTableMap throwing or an unknown type raising
    /// SwitchExpressionException, are inside the try, so they also become Failure or Canceled
    /// instead of escaping.
    /// </summary>
    public async Task<ResultTuple> ExecuteWorkItem(WorkItemState wu)
    {
        CurrentWorkItem = wu;
        ResultTuple? result = null;
        try
        {
            // Each branch returns a Task that is awaited here. The DataValidationCompare handler
            // is the only one not given this executor, so it cannot read the current item or
            // databases through it.
            result = await (wu.GetWorkItemType() switch
            {
                WorkItems.WorkItemType.Connect => ConnectionChecks.ValidateConnectionsAsync(this, wu.GetTableMap(), wu.Connection),
                WorkItems.WorkItemType.RunScript => ParallelRunner.RunOnAllDatabases(this, wu.GetForeignKeyInfo(), wu.Connection),
                WorkItems.WorkItemType.Disconnect => ShutdownService.ShutdownAsync(this),
                WorkItems.WorkItemType.ExportData => TableExporter2.ExportAsync(this, wu.GetExportDataInfo(),
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.ReadMetadata => MetadataLoader2.LoadMetadataAsync(this, wu.GetMetadataReadInfo(),
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.ApproximateTableSizes => TableSizeLoader.LoadTableSizesAsync(this, 
                    wu.GetTableSizeEstimator(), changeWriter),
                WorkItems.WorkItemType.CountRecords => TableRecordCounter2.CountTableRecordsAsync(this, wu.GetRecordCounter(),
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.FetchDdl => DdlExporter.ExportDdlAsync(this, wu.DdlFetch, changeWriter),
                WorkItems.WorkItemType.DropTable => TableDropper.DropTableAsync(this, wu.GetDropTableInfo(),
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.TruncateTable => TableTruncator.TruncateTableAsync(this, wu.GetTruncateTableInfo(),
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.CreateSchema => SchemaSqlRunner.RunSchemaSql(this, wu.GetSchemaDefinition(),
                    wu.Connection),
                WorkItems.WorkItemType.CreateUserDataType => UserDataTypeMigrator.MigrateUserDataTypeAsync(this,
                    wu.GetUserTypeDefinition(), wu.Connection, changeWriter),
                WorkItems.WorkItemType.CreateTable => TableCreator.CreateTableAsync(this, wu.GetTableDefinition(),
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.CreateIndex => ReplicationPipeline.RunPipelineAsync(this, wu.GetIndexDefinition(),
                    wu.Connection),
                WorkItems.WorkItemType.CreateSequence => SequenceSetup.EnsureSequence(this, wu.GetSequenceDefinition(),
                    wu.Connection),
                WorkItems.WorkItemType.CreateForeignKey => BatchExecutor.ExecuteBatchAsync(this, wu.GetForeignKeyDefinition(),
                    wu.Connection),
                WorkItems.WorkItemType.StorageCleanup => TableCleanup.CleanupTableAsync(this, wu.SchemaSettings,
                    changeWriter),
                WorkItems.WorkItemType.DeltaCopyPreparation => DatabaseReplicator.ReplicateAsync(this, wu.GetDeltaCopyContext(),
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.ImportData => DataImportRunner.RunImportAsync(this, wu.GetImportDataInfo()),
                WorkItems.WorkItemType.LoadTableData => TableLoader.RunLoadAsync(this, wu.GetLoadTableInfo(),
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.StreamDataIntoRemoteStorage => TableExporter.ExportAsync(this, wu.GetRemoteStreamInfo(),
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.ResetIdentityCounters => TableRecordCounter.CountRecordsAsync(this, 
                    wu.GetIdentityCounterReset(), wu.Connection),
                WorkItems.WorkItemType.DropMySqlTempIndex => SqlCommandRunner.ExecuteSqlAsync(this, wu.GetTempIndexDefinition(), 
                    wu.Connection),
                WorkItems.WorkItemType.DataValidationFetch => ValidationTasks.ValidateAsync(this, wu.DataValidation,
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.DataValidationCompare => DataValidator.ValidateTableAsync(wu.DataValidation, 
                    changeWriter),
                WorkItems.WorkItemType.CompareData => ReplicationQueries.RunDiffAsync(this, wu.GetCompareData(),
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.CompareSanitize => DataDiffRunner.RunDataDiffAsync(this, wu.GetCompareData(),
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.CompareByRowVersion => DateRangeSynchronizer.LoadDateRange(this, 
                    wu.Extras, wu.Connection, changeWriter),
                WorkItems.WorkItemType.SynchronizeData => ReplicationRunner.RunAsync(this, wu.GetSynchronizeInfo(),
                    wu.Connection, changeWriter),
                WorkItems.WorkItemType.CleanupDataLoad => RelationalQueryRunner.ExecuteRelationalQueryAsync(this,
                    wu.CleanupLoad, wu.Connection),
                _ => throw new SwitchExpressionException(wu.GetWorkItemType())
            });
        }
        catch (OperationCanceledException) { result = ResultTuple.Canceled; }
        catch (Exception e)
        {
            // Once cancellation is requested, any exception counts as Canceled, not only
            // OperationCanceledException. This way errors raised by commands being cancelled are
            // not reported as failures.
            var r = cancellationToken.IsCancellationRequested ? ResultTuple.Canceled 
                : ResultTuple.Failure(e, "Exception occurred while running WorkPackage work unit in SessionContext");
            result = r;
        }
        finally
        {
            // Covers a handler whose task completes with null, so callers always receive a
            // non-null result.
            if (result == null)
                result = ResultTuple.Failure($"WorkPackage {wu.GetWorkItemType().Description()} work unit "
                    + $"did not return a value", "Exception occurred while running WorkPackage work unit in SessionContext");
            // Only real failures are logged here. Cancellations and warnings are returned to the
            // caller without a record, and LogFailure itself also writes nothing after
            // cancellation.
            if (result is { Failed: true, Cancelled: false, IsWarning: false })
            {
                LogFailure(result.ErrorMessage, null);
            }
            // Cleared even when the handler throws, so a failed item's retry count and offset do
            // not leak into later log records.
            CurrentWorkItem = null;
        }
        return result;
    }

    /// <summary>
    /// Writes the exception's report text and stack trace, tagged with worker id, worker index,
    /// retry count and offset. It writes nothing once cancellation is requested.
    /// </summary>
    public void ReportException(Exception e)
    {
        if (GetCancellationToken().IsCancellationRequested) return;
        var record = new ReplicationRecord();
        record.SetLabel(Helper.Shortened(GetWorkerId()));
        record.SetSequenceNumber(GetWorkerIndex());
        record.SetSkipRows(GetWorkItemNumber());
        record.SetTimeoutSeconds(GetWorkItemOffset());
        record.Name = e.ToReport(false);
        record.SetDescription(e.StackTrace);
        changeWriter.ForwardGkEvent(record);
    }

    public void LogMessage(StringBuilder? message, string? stackTrace)
    {
        LogMessage(message?.ToString(), stackTrace);
    }
    
    /// <summary>
    /// Skips null, empty or whitespace text, and writes nothing after cancellation. Written as a
    /// StatusRecord, unlike failures, which go out as ExtendedStringRecord.
    /// </summary>
    public void LogMessage(string? errorText, string? stackTrace)
    {
        if (errorText.IsNullOrWhiteSpace() || GetCancellationToken().IsCancellationRequested) return;
        var record = new StatusRecord();
        record.SetLabel(Helper.Shortened(GetWorkerId()));
        record.SetSequenceNumber(GetWorkerIndex());
        record.SetSkipRows(GetWorkItemNumber());
        record.SetTimeoutSeconds(GetWorkItemOffset());
        record.Name = errorText;
        record.SetDescription(stackTrace);
        changeWriter.ForwardGfEvent(record);
    }

    /// <summary>
    /// A null exception is logged with a default message and no stack trace.
    /// </summary>
    public void LogFailure(Exception? e)
    {
        var message = e?.Message ?? "Undefined error in running WorkPackage work unit";
        LogFailure(message, e?.StackTrace);
    }

    /// <summary>
    /// Unlike LogMessage, empty or null text is still written. Only cancellation suppresses the
    /// record.
    /// </summary>
    public void LogFailure(string? errorText, string? stackTrace)
    {
        if (GetCancellationToken().IsCancellationRequested) return;
        var record = new ExtendedStringRecord();
        record.SetLabel(Helper.Shortened(GetWorkerId()));
        record.SetSequenceNumber(GetWorkerIndex());
        record.SetSkipRows(GetWorkItemNumber());
        record.SetTimeoutSeconds(GetWorkItemOffset());
        record.Name = errorText;
        record.SetDescription(stackTrace);
        changeWriter.ForwardVyEvent(record);
    }

    /// <summary>
    /// Written even after cancellation, unlike the error and status logs.
    /// </summary>
    public void LogTrace(string message, string object_name)
    {
        changeWriter.LogDiagnostic(new CompletionEvent(object_name, message));
    }

    /// <summary>
    /// Takes the table name from the running work item, or null when none is running. totalCount
    /// becomes the start index and returnCount the end index. For example, LogRecordCount("rows",
    /// 500, 20) records 500 and 20 under alias "rows".
    /// </summary>
    public void LogRecordCount(string logList, int totalCount, int returnCount)
    {
        if (logList.IsNullOrWhiteSpace()) return;
        QualifiedName? qn = CurrentWorkItem?.GetQualifiedName();
        var descriptor = new TableDescriptor();
        descriptor.SetTableName(qn);
        descriptor.SetStartIndex(totalCount);
        descriptor.SetEndIndex(returnCount);
        descriptor.Alias = logList;
        changeWriter.DispatchAsync(descriptor);
    }

    /// <summary>
    /// Carries no table name and is marked as included. It is written regardless of cancellation.
    /// </summary>
    public void LogInfo(string informationSchema, string body)
    {
        var descriptor = new TableDescriptor();
        descriptor.SetIncluded(true);
        descriptor.Alias = informationSchema;
        descriptor.SetFilter(body);
        changeWriter.DispatchAsync(descriptor);
    }

    public Guid GetWorkerId() => sessionId;
    public int GetWorkerIndex() => localTrkId;
    public CancellationToken GetCancellationToken() => cancellationToken;

    public bool IsPaused()
    {
        return paused;
    }

    public void SetPaused(bool state)
    {
        paused = state;
    }

    public bool IsRunning()
    {
        return !IsPaused();
    }
    /// <summary>
    /// There are two separate triggers. While cancelling, a disconnected current database is
    /// enough, even if no reconnect was requested. Otherwise a reconnect must be requested and at
    /// least one mapped database must be disconnected. A null current database fails the first
    /// test, because null == false is false.
    /// </summary>
    public bool HasDisconnectedDatabase()
    {
        if (IsCancelling() && CurrentDatabase?.Connected == false)
            return true;
        return IsReconnectNeeded() && GetDatabases().Any(db => db != null && !db.Connected);
    }

    public bool IsReconnectNeeded()
    {
        return reconnectNeeded;
    }

    public void SetReconnectNeeded(bool state)
    {
        reconnectNeeded = state;
    }

    public bool IsCancelling()
    {
        return cancelling;
    }

    public void SetCancelling(bool state)
    {
        cancelling = state;
    }

    /// <summary>
    /// Tries to cancel the current command on the current database and on each mapped database.
    /// Each cancel is wrapped in its own RunWithTimeout call, and all of them are awaited together.
    /// If the current database is also in the map, its command is cancelled twice.
    /// </summary>
    public async Task CancelAllCommandsAsync()
    {
        var tasks = new List<Task>();
        // Captured once so the lambda cancels the database that was current when cancellation
        // began, even if CurrentDatabase changes meanwhile.
        var localDb = CurrentDatabase;
        Action cancelLocal = () => localDb?.CurrentCommand?.Cancel();
        tasks.Add(cancelLocal.RunWithTimeout(10000));
        foreach (var db in GetDatabases())
        {
            Action cancelDb = () => db?.CurrentCommand?.Cancel();
            tasks.Add(cancelDb.RunWithTimeout(10000));
        }
        await Task.WhenAll(tasks);
    }

    private void OnCancellationRequested()
    {
        // Runs inside the token's callback, which cannot await, so the cancellation work is
        // started without waiting for it to finish.
        CancelAllCommandsAsync().RunAndForget();
    }
}
