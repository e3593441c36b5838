/*
 * The callbacks through which the planner hands its work items to the replicator: BatchHandler
 * queues a batch for the workers, FallbackBatchHandler numbers a batch before it is queued, the
 * item handler sends one chunk to every worker, and the concurrency limit is the number of workers.
 * ReplicationRunner wraps them so each batch also goes through its tracker.
 */
using System;
using System.Threading.Tasks;

using ReplicationEngine;

public sealed class WorkItemHandlers(
    Func<(WorkItem2 Item, WorkerConnectivity Connectivity)[], Task> batchHandler,
    Func<(WorkItem2 Item, WorkerConnectivity Connectivity)[], Task> fallbackBatchHandler,
    Func<WorkItem2, Task> itemHandler,
    int concurrencyLimit)
{
    public Func<(WorkItem2 Item, WorkerConnectivity Connectivity)[], Task> BatchHandler { get; } = batchHandler;

    public Func<(WorkItem2 Item, WorkerConnectivity Connectivity)[], Task> FallbackBatchHandler { get; } = fallbackBatchHandler;

    public Func<WorkItem2, Task> GetItemHandler() => itemHandler;

    public int GetConcurrencyLimit() => concurrencyLimit;
}
