/*
 * The planner's queue as its job helpers see it (issue 11), written from its callers (TableExporter,
 * ScriptRunner, RecordCounter, DdlFetcher, DatabaseConnector, ReplicationValidator, SanitizeTaskFactory,
 * DatabaseEngine.Objects, ComparisonRunner): the planner hands in its own members as delegates, so a
 * helper queues work items (pfl; pfm for the second queue a forced refresh uses), sets the step
 * total (pfh), reports a message or an error under a table's id (pfr, pfq), queues imports (pfo) and
 * waits until the queue is idle (pfp). DataLoadWorkflow reads the run's queued items of given types (WorkQueue).
 */
#nullable disable

public sealed class ExportContext
{
    /// <summary>Queues a work item on the source/target queue.</summary>
    public Action<WorkItem2> pfl;

    /// <summary>Queues a work item on the second queue (forced refresh).</summary>
    public Action<WorkItem2> pfm;

    /// <summary>Queues an import work item (ImportScheduler, once an export slice is written).</summary>
    public Action<WorkItem2> pfo;

    /// <summary>Reports an error with its exception under a table's id (null: the run as a whole).</summary>
    public Action<int?, string, Exception> pfq;

    /// <summary>Sets the number of steps the notifier counts.</summary>
    public Action<int> pfh;

    /// <summary>Reports a message under a table's id (null: the run as a whole).</summary>
    public Action<int?, string> pfr;

    /// <summary>Completes when every queued work item has been carried out.</summary>
    public Func<Task> pfp;

    /// <summary>The work items of the given types queued so far in the run, in queue order.</summary>
    public Func<ReplicationEngine.WorkItems.WorkItemType[], Task<IEnumerable<WorkItem2>>> WorkQueue;
}
