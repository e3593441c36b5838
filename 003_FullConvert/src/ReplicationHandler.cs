/*
 * Relays replication engine events to a ReplicationRunner and then to optional callbacks that the
 * running job registers. Each event method first updates the runner held in _dispatcher, then
 * invokes the matching callback if one is set. Stage callbacks are awaited, while table, result,
 * progress and completion callbacks are started without waiting. SetContext must be called before
 * events arrive, because most methods use _dispatcher without a null check.
 */
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;

public sealed class ReplicationHandler : ErrorReporter
{
    private Func<TimeSpan, Task>? _switchProgressActionsAsync;
    private Func<ReplicationEngine.ProgressStage, ProgressStagePhase, ResultTuple?, TimeSpan, Task>? _switchProgressStageAsync;
    private int _tableIndex;
    private Func<int, Task>? _switchTableAsync;
    private Func<int, ResultTuple, Task>? _switchTableResultAsync;
    private Func<TransferStatus, Task>? _progressHandler;
    private Func<TableStats, Task>? _completionHandler;
    /// <summary>
    /// Assigned by SetContext and null until then, so only the relays that use ?. tolerate an event
    /// that arrives first.
    /// </summary>
    private ReplicationRunner _dispatcher = null!;

    /// <summary>
    /// Always yields an empty sequence, whatever types are requested.
    /// </summary>
    public Task<IEnumerable<WorkItem2>> GetItemsAsync(params WorkItemType[] types) => Enumerable.Empty<WorkItem2>().ToTask();

    public Func<TimeSpan, Task>? GetTimeSpanHandler()
    {
        return _switchProgressActionsAsync;
    }

    public void SetTimeSpanHandler(Func<TimeSpan, Task>? handler)
    {
        _switchProgressActionsAsync = handler;
    }

    public override Task HandleDelayAsync(DelayRequest e)
    {
        // With no delay handler set, the call completes at once.
        return GetTimeSpanHandler()?.Invoke(e.GetElapsed()) ?? Task.CompletedTask;
    }

    public Func<ReplicationEngine.ProgressStage, ProgressStagePhase, ResultTuple?, TimeSpan, Task>? GetStageHandler()
    {
        return _switchProgressStageAsync;
    }

    public void SetStageHandler(Func<ReplicationEngine.ProgressStage, ProgressStagePhase, ResultTuple?, TimeSpan, Task>? handler)
    {
        _switchProgressStageAsync = handler;
    }

    public Task<ReplicationEngine.ProgressStage[]> GetStagesAsync(Func<ReplicationEngine.ProgressStage[]> func) => func().ToTask();

    public Task OnStageStartAsync(StageHolder e)
    {
        _dispatcher.StartPhase(e);
        // Before is reported with no result and zero elapsed time. The runner is told first, so
        // the phase has started before the callback runs.
        return GetStageHandler()?.Invoke(e.GetStage(), ProgressStagePhase.Before, null, TimeSpan.Zero) ?? Task.CompletedTask;
    }

    public async Task OnStageEndAsync(ProgressReport e)
    {
        _dispatcher.OnStageCompleted(e);
        // Awaited, so this method does not finish until the stage callback has finished.
        await (GetStageHandler()?.Invoke(e.GetStage(), ProgressStagePhase.After, e.GetResult(), e.GetElapsed()) ?? Task.CompletedTask);
    }

    public void SetCounter(int index)
    {
        SetCounterValue(index);
    }

    public Task ApplyTablesAsync(TableReplicationConfig[] tables)
    {
        return Task.CompletedTask;
    }

    public int GetCounter()
    {
        return _tableIndex;
    }

    public void SetCounterValue(int index)
    {
        _tableIndex = index;
    }

    public Func<int, Task>? GetIntHandler()
    {
        return _switchTableAsync;
    }

    public void SetIntHandler(Func<int, Task>? handler)
    {
        _switchTableAsync = handler;
    }

    public Func<int, ResultTuple, Task>? GetResultHandler()
    {
        return _switchTableResultAsync;
    }

    public void SetResultHandler(Func<int, ResultTuple, Task>? handler)
    {
        _switchTableResultAsync = handler;
    }

    public Task HandleCompletedAsync(CompletionEvent e)
    {
        _dispatcher.RemoveWorkItem(e.GetIndex());
        // The work item is removed before the callback fires. The callback is not awaited, so its
        // failures and its timing do not hold up the returned task.
        GetIntHandler()?.Invoke(e.GetIndex()).RunAndForget();
        return Task.CompletedTask;
    }

    public async Task RunAndNotifyAsync(WorkItemOutcome e)
    {
        // The result callback only starts after the runner has finished handling the outcome.
        await _dispatcher.HandleWorkItemAsync(e.Sequence, e.Result);
        GetResultHandler()?.Invoke(e.Sequence, e.Result).RunAndForget();
    }

    public Func<TransferStatus, Task>? ProgressHandler
    {
        get => _progressHandler;
        set => _progressHandler = value;
    }

    public Func<TableStats, Task>? CompletionHandler
    {
        get => _completionHandler;
        set => _completionHandler = value;
    }

    public Task RaiseProgress(TransferStatus e)
    {
        _dispatcher.UpdateWorkItemStats(e);
        // The callback is started without awaiting, and the method returns an already completed
        // task.
        ProgressHandler?.Invoke(e).RunAndForget();
        return Task.CompletedTask;
    }

    public Task RaiseCompletion(TableStats e)
    {
        _dispatcher.UpdateWorkItemDetailedStats(e);
        CompletionHandler?.Invoke(e).RunAndForget();
        return Task.CompletedTask;
    }

    public Task InitializeAsync()
    {
        return Task.CompletedTask;
    }

    public void OnSessionChanged(DerivedRecord e)
    {
        // The ?. makes this a no-op when no runner has been set.
        _dispatcher?.OnError(e);
    }

    public void OnWarningRaised(AlertMessage e)
    {
        _dispatcher?.RecordError(e);
    }

    public void OnMessageLogged(ValueRecord e)
    {
        _dispatcher?.RecordWarning(e);
    }

    public void LogFailure(ErrorInfo e)
    {
        // Writes only to the debug log and does not involve the runner.
        Helper.DebugLog(e.ProcessId, e.Message, null);
    }

    public void HandleRequestAsync(ProgressInfo e)
    {
        // The runner's log write is not awaited.
        _dispatcher.WriteInfoLog(e).RunAndForget(false);
    }

    public ReplicationRunner GetContext()
    {
        return _dispatcher;
    }

    public void SetContext(ReplicationRunner context)
    {
        _dispatcher = context;
    }

    public void ApplyResult(ChangeNotice e)
    {
        _dispatcher.ApplyMetadata(e);
    }

    public Task NotifyTable(TableSizeSet e)
    {
        _dispatcher.ApplyTableSizes(e.TableSizes);
        return Task.CompletedTask;
    }

    /// <summary>
    /// Tells a stage callback whether it is being called at the start (Before) or at the end
    /// (After) of a stage.
    /// </summary>
    public enum ProgressStagePhase
    {
        Before,
        After
    }
}
