/*
 * Adapts replication engine callbacks to a MetadataSource and optional delegates: each Notify
 * method first records the event in the engine given to SetEngine, then calls the matching handler
 * if one is set. SetEngine must be called before any notification that uses GetEngine() directly,
 * or that notification throws NullReferenceException; only the three Forward…Event methods use ?.
 * and do nothing without an engine. Stage handlers are awaited or returned to the caller, while
 * item, starting and summary handlers are started with RunAndForget, so the caller does not wait
 * for them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using ReplicationEngine;
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;
using FullConvertConsole;

public sealed class ReplicationEvents : DataSource
{
    private Func<TimeSpan, Task> _pauseHandler;
    private Func<ProgressStage, ProgressStagePhase, ResultTuple, TimeSpan, Task> _progressHandler;
    /// <summary>
    /// Holds the last value passed to UpdateAttempts or SetAttempts; nothing else here changes it.
    /// </summary>
    private int _attempts;
    private Func<int, Task> _itemHandler;
    private Func<int, ResultTuple, Task> _itemResultHandler;
    private MetadataSource _engine;

    /// <summary>
    /// There is never any work item to list, so the result is always empty.
    /// </summary>
    public Task<IEnumerable<WorkItemState>> ListWorkItemsAsync(params WorkItemType[] types) =>
        Enumerable.Empty<WorkItemState>().ToTask();

    public Func<TimeSpan, Task> GetPauseHandler() => _pauseHandler;

    public void SetPauseHandler(Func<TimeSpan, Task> handler)
    {
        _pauseHandler = handler;
    }

    /// <summary>
    /// Without a pause handler this returns a completed task, so callers can always await it.
    /// </summary>
    public Task NotifyPause(ProjectRunRecord record) => GetPauseHandler()?.Invoke(record.Duration) ?? Task.CompletedTask;

    public Func<ProgressStage, ProgressStagePhase, ResultTuple, TimeSpan, Task> GetProgressHandler() => _progressHandler;

    public void SetProgressHandler(Func<ProgressStage, ProgressStagePhase, ResultTuple, TimeSpan, Task> handler)
    {
        _progressHandler = handler;
    }

    public Task<ProgressStage[]> GetStagesAsync(Func<ProgressStage[]> stages) => stages.Invoke().ToTask();

    public Task NotifyStageBeforeAsync(ProgressStageHolder holder)
    {
        GetEngine().ProgressInitialize(holder);
        // The Before phase has no result yet, so null and a zero duration are passed; the After
        // phase carries the report's result and elapsed time.
        return GetProgressHandler()?.Invoke(holder.GetStage(), ProgressStagePhase.Before, null!, TimeSpan.Zero) ?? Task.CompletedTask;
    }

    public async Task NotifyStageAfterAsync(ProgressReport report)
    {
        GetEngine().ProgressUpdate(report);

        Func<ProgressStage, ProgressStagePhase, ResultTuple, TimeSpan, Task> func = GetProgressHandler();
        await (func?.Invoke(report.GetStage(), ProgressStagePhase.After, report.GetResult(), report.GetElapsed()) ?? Task.CompletedTask);
    }

    public void UpdateAttempts(int attempts)
    {
        SetAttempts(attempts);
    }

    /// <summary>
    /// Record changes are ignored, and the task completes at once.
    /// </summary>
    public Task OnRecordsChanged(ReplicationTable[] tables) => Task.CompletedTask;

    public int GetAttempts() => _attempts;

    public void SetAttempts(int value)
    {
        _attempts = value;
    }

    public Func<int, Task> GetItemHandler() => _itemHandler;

    public void SetItemHandler(Func<int, Task> handler)
    {
        _itemHandler = handler;
    }

    public Func<int, ResultTuple, Task> GetItemResultHandler() => _itemResultHandler;

    public void SetItemResultHandler(Func<int, ResultTuple, Task> handler)
    {
        _itemResultHandler = handler;
    }

    public Task NotifyItemCompleted(ItemKey key)
    {
        GetEngine().StartJob(key.GetSequence());

        Func<int, Task> func = GetItemHandler();
        // The handler gets the item's sequence number and is not awaited, so its failures do not
        // reach the caller.
        if (func != null)
            func(key.GetSequence()).RunAndForget();

        return Task.CompletedTask;
    }

    public async Task NotifyItemResultAsync(WorkItemRecord record)
    {
        // The engine stores the result first, so the handler runs only after the result has been
        // recorded.
        await GetEngine().CompleteJobAsync(record.Ordinal, record.Result);

        Func<int, ResultTuple, Task> func = GetItemResultHandler();
        if (func != null)
            func(record.Ordinal, record.Result).RunAndForget();
    }

    public Func<TransferStatistics, Task> StartingHandler { get; set; }

    public Func<RecordStatistics, Task> SummaryHandler { get; set; }

    public Task NotifyStarting(TransferStatistics statistics)
    {
        GetEngine().UpdateProgress(statistics);

        Func<TransferStatistics, Task> func = StartingHandler;
        if (func != null)
            func(statistics).RunAndForget();

        return Task.CompletedTask;
    }

    public Task NotifySummary(RecordStatistics statistics)
    {
        GetEngine().UpdateProgress(statistics);

        Func<RecordStatistics, Task> func = SummaryHandler;
        if (func != null)
            func(statistics).RunAndForget();

        return Task.CompletedTask;
    }

    /// <summary>
    /// There is nothing to finish, so this always completes at once.
    /// </summary>
    public Task CompleteAsync()
    {
        return Task.CompletedTask;
    }

    public void ForwardGkEvent(ReplicationRecord record) => GetEngine()?.AddError(record);

    public void ForwardVyEvent(ExtendedStringRecord record) => GetEngine()?.AddError(record);

    public void ForwardGfEvent(StatusRecord record) => GetEngine()?.AddWarning(record);

    public void LogDiagnostic(CompletionEvent completion) =>
        Helper.DebugLog(completion.Source, completion.GetMessage(), null);

    /// <summary>
    /// Table processing starts in the background, and this method returns before it finishes.
    /// </summary>
    public void DispatchAsync(TableDescriptor descriptor) =>
        GetEngine().LogDataValidationFailure(descriptor).RunAndForget(false);

    public MetadataSource GetEngine() => _engine;

    public void SetEngine(MetadataSource engine)
    {
        _engine = engine;
    }

    public void ForwardSnapshot(DatabaseSnapshot snapshot) => GetEngine().ApplyMetadata(snapshot);

    public Task ForwardExport(TableSizeList sizes)
    {
        // The sizes are handed over synchronously, so the returned task is already complete.
        GetEngine().ApplyTableSizes(sizes.GetSizes());
        return Task.CompletedTask;
    }

    public enum ProgressStagePhase
    {
        Before = 0,
        After = 1,
    }
}
