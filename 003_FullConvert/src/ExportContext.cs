/*
 * The planner's queue as its job helpers see it, written from its callers (TableExporter,
 * ScriptRunner, RecordCounter, DdlFetcher, DatabaseConnector, ReplicationValidator, SanitizeTaskFactory,
 * DatabaseEngine.Objects, ComparisonRunner): the planner hands in its own members as delegates, so a
 * helper queues work items (EnqueueWorkItem; EnqueueSecondaryWorkItem for the second queue a forced
 * refresh uses), sets the step total (SetStepCount), reports a message or an error under a table's id
 * (ReportMessage, ReportError), queues imports (EnqueueImport) and waits until the queue is idle
 * (WaitForIdleAsync). DataLoadWorkflow reads the run's queued items of given types (WorkQueue).
 */
#nullable disable

public sealed class ExportContext
{
    /// <summary>Queues a work item on the source/target queue.</summary>
    public Action<WorkItem2> EnqueueWorkItem;

    /// <summary>Queues a work item on the second queue (forced refresh).</summary>
    public Action<WorkItem2> EnqueueSecondaryWorkItem;

    /// <summary>Queues an import work item (ImportScheduler, once an export slice is written).</summary>
    public Action<WorkItem2> EnqueueImport;

    /// <summary>Reports an error with its exception under a table's id (null: the run as a whole).</summary>
    public Action<int?, string, Exception> ReportError;

    /// <summary>Sets the number of steps the notifier counts.</summary>
    public Action<int> SetStepCount;

    /// <summary>Reports a message under a table's id (null: the run as a whole).</summary>
    public Action<int?, string> ReportMessage;

    /// <summary>Completes when every queued work item has been carried out.</summary>
    public Func<Task> WaitForIdleAsync;

    /// <summary>The work items of the given types queued so far in the run, in queue order.</summary>
    public Func<ReplicationEngine.WorkItems.WorkItemType[], Task<IEnumerable<WorkItem2>>> WorkQueue;
}
