/*
 * Adapts the IReportWriter callbacks onto two collaborators. Each call is forwarded to either the
 * replication handler or the replication runner, with its argument passed unchanged and that
 * call's task returned. NotifyCompletion and FlushPending do nothing and return an already
 * completed task.
 */
using System;
using System.Threading.Tasks;
using Meta;

public sealed class StoreGateway : IReportWriter
{
    private ReplicationHandler handler;
    private ReplicationRunner runner;

    public StoreGateway(ReplicationHandler actor, ReplicationRunner collectionProgress)
    {
        handler = actor;
        runner = collectionProgress;
    }

    public Task ProcessRequest(CompletionEvent k) => handler.HandleCompletedAsync(k);

    public Task ProcessCommand(WorkItemOutcome k) => handler.RunAndNotifyAsync(k);

    public Task NotifyCompletion(Guid k, bool v) => Task.CompletedTask;

    /// <summary>
    /// ApplyResult runs to completion before the finished task is returned, so the change is
    /// already applied when the caller awaits.
    /// </summary>
    public Task HandleChange(ChangeNotice k)
    {
        handler.ApplyResult(k);
        return Task.CompletedTask;
    }

    public Task OnTableCreated(TableCreationInfo k) => runner.SetTableStatus(k.GetQualifiedName(), k.Status);

    public Task ResolveName(QualifiedName k) => runner.MarkTableForDrop(k);

    /// <summary>The views, procedures or functions a worker read, for the project's database.</summary>
    public Task ApplyDdl(ValidationRequest k) => runner.ApplyDdl(k);

    public Task LoadTable(TableSizeSet k) => handler.NotifyTable(k);

    public Task ApplyFilter(ObjectReference k) => runner.ApplyWhereClauses(k);

    public Task ApplyMapping(MappingSpec k) => runner.ApplyRowCount(k);

    /// <summary>
    /// The only member with a result: it passes on the runner's answer for whether this name is
    /// marked for drop.
    /// </summary>
    public Task<bool> CheckExists(QualifiedName tableCollectionMetadata)
        => runner.IsTableMarkedForDrop(tableCollectionMetadata);

    public Task StartJob(TransferStatus k) => handler.RaiseProgress(k);

    public Task StopJob(TableStats k) => handler.RaiseCompletion(k);

    public Task FlushPending() => Task.CompletedTask;

    /// <summary>
    /// These void callbacks forward straight to the handler and give the caller no task to await.
    /// </summary>
    public void OnSessionChanged(DerivedRecord envelope)
        => handler.OnSessionChanged(envelope);

    public void OnConfigChanged(AlertMessage envelope)
        => handler.OnWarningRaised(envelope);

    public void OnStateChanged(ValueRecord envelope)
        => handler.OnMessageLogged(envelope);

    public void OnProgress(ProgressInfo envelope)
        => handler.HandleRequestAsync(envelope);

    public void OnError(ErrorInfo envelope)
        => handler.LogFailure(envelope);
}
