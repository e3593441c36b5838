/*
 * Queues record-count work items, one per table or one per partition, through context.EnqueueWorkItem. It then
 * awaits context.WaitForIdleAsync once after every table has been visited and reports success.
 */
using System.Threading.Tasks;
using Meta;
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;

public static class RecordCounter
{
    public static async Task<ResultTuple> RunRecordCountsAsync(TableReplicationConfig[] tables, ExecutionOptions options, ExportContext context)
    {
        // When Verbose is true, returns success at once without queueing anything or touching
        // any table's RecordsRun.
        if (options.Verbose)
        {
            return ResultTuple.Success;
        }

        foreach (TableReplicationConfig table in tables)
        {
            // With no source filter, the known Records total becomes the run count.
            if (table.MergedSourceWhere.IsNullOrWhiteSpace())
            {
                table.GetTableOptions().RecordsRun = table.GetTableOptions().Records;
            }

            // Skips tables that already have a positive count, no filter and one partition.
            // Example: Records 500, no filter and 1 partition gives RecordsRun 500 and the table
            // is skipped; Records 0 is queued instead.
            if (table.GetTableOptions().RecordsRun > 0 && table.MergedSourceWhere.IsNullOrWhiteSpace() && table.GetPartitionCount() == 1)
            {
                continue;
            }

            if (table.GetPartitionCount() == 1)
            {
                // A single partition is counted with no extra filter and partition number 0.
                QueueCountRecords(table, null, 0, context);
                continue;
            }

            for (int j = 1; j <= table.GetPartitionCount(); j++)
            {
                // Partitions are numbered from 1 but the expression array is zero-based, so 3
                // partitions queue items 1, 2 and 3 with expressions [0], [1] and [2].
                QueueCountRecords(table, table.GetPartitioningWhereExpressions()[j - 1], j, context);
            }
        }

        await context.WaitForIdleAsync.Invoke();
        return ResultTuple.Success;
    }

    private static void QueueCountRecords(TableReplicationConfig table, string partitionFilter, int partition, ExportContext context)
    {
        // Joins the table's own filter with the partition filter; the partition filter is null for
        // single-partition tables.
        string filter = Database.CombineWhere(table.MergedSourceWhere, partitionFilter);
        var request = new CountRequest();
        request.SetTableName(table.Name);
        request.Filter = filter;
        request.SetPartition(partition);
        var workItem = new WorkItem2();
        workItem.Type = WorkItemType.CountRecords;
        workItem.SetTargetId(table.GetRetryCount());
        workItem.SetRecordCount(request);
        // The null-conditional call drops the item without error when EnqueueWorkItem is unset.
        context.EnqueueWorkItem?.Invoke(workItem);
    }
}
