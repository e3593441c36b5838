/*
 * Prepares and runs a replication load. It fills in the table list and the comparison options when
 * they are missing, orders the tables by row count, and splits them using the primary database's
 * foreign-key info. It then loads the second group of the split before the first, and drains the
 * worker queue before reporting success.
 */
using System.Linq;
using System.Threading.Tasks;
using ReplicationEngine.Options;
using Util;

public sealed partial class ReplicationPlanner {
  private async Task<ResultTuple> CleanupTableFkAsync(
    DataComparisonOptions dataCompareOption,
    TableReplicationConfig[] metaInfos
  ) {
    var context = new SyncContext { Owner = this, Options = dataCompareOption };

    if (metaInfos == null) metaInfos = GetTables();

    // This must run before the next line assigns Options. Otherwise the total would never be set.
    // The total always counts every table from GetTables, even when a narrower list was passed in.
    if (context.Options == null) Notifier.SetCounter(GetTables().Length);

    if (context.Options == null) context.Options = DefaultComparisonOptions;

    // A table with no row count sorts as long.MaxValue, so it comes before every
    // measured table.
    var tablesOrdered = metaInfos
      .OrderByDescending(o => o.GetTableOptions().Records ?? long.MaxValue)
      .ToArray();

    var (laterTables, firstTables) = SplitTablesByDependency(tablesOrdered, GetPrimaryDatabase().FkInfos);

    await context.LoadAsync(firstTables, true);
    await context.LoadAsync(laterTables, false);
    await WaitForIdleAsync();
    return ResultTuple.Success;
  }

  private async Task WaitForIdleAsync() {
    // When the queue is empty and ProcessedCount is zero, the method returns at once without
    // creating or awaiting a completion source.
    if (!WorkerQueue.IsEmpty || ProcessedCount != 0) {
      Completion = new TaskCompletionSource();
      // Items for every worker are sent only now, so that none can finish before Completion exists.
      while (EveryWorkerQueue.TryDequeue(out WorkItem2 item)) await RunSettings.GetItemHandler()(item);
      // The queue is copied to an array before Clear, so the handler keeps its items after the
      // queue is emptied.
      await RunSettings.BatchHandler(System.Linq.Enumerable.ToArray(WorkerQueue));
      WorkerQueue.Clear();
      await Completion.Task;
    }
  }
}
