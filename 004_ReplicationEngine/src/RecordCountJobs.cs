/*
 * Queues one record-count work item per table, or per partition, on the export dispatcher, then
 * waits for the dispatcher to drain. Tables whose count is already known are skipped, and
 * AllowNull skips everything.
 */
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;

public static class RecordCountJobs {
    public static async System.Threading.Tasks.Task<ResultTuple> RunCountJobsAsync(ReplicationTable[] tables, NameOptions options, ExportOptions dispatcher) {
        if (options.GetAllowNull()) {
            return ResultTuple.Success;
        }
        foreach (ReplicationTable table in tables) {
            if (table.SourceWhereResolved.IsNullOrWhiteSpace()) {
                // Without a source filter, the stored record total becomes the run count.
                table.GetTableSettings().RecordsRun = table.GetTableSettings().Records;
            }
            long? recordsRun = table.GetTableSettings().RecordsRun;
            // Skips only a table with no filter, one partition and a positive count, such as
            // Records 500. A null RecordsRun compares false and is queued.
            if (!(recordsRun > 0) || !table.SourceWhereResolved.IsNullOrWhiteSpace() || table.GetPartitionCount() != 1) {
                if (table.GetPartitionCount() == 1) {
                    Enqueue(table, null, 0);
                } else {
                    // Partitions are numbered from 1, while filters are indexed from 0.
                    for (int partition = 1; partition <= table.GetPartitionCount(); partition++) {
                        Enqueue(table, table.GetPartitionWhereExpressions()[partition - 1], partition);
                    }
                }
            }
        }
        await dispatcher.DrainAsync();
        return ResultTuple.Success;

        void Enqueue(ReplicationTable table, string partitionFilter, int partition) {
            string where = Meta.Database.CombineWhere(table.SourceWhereResolved, partitionFilter);
            SourceTableDescriptor descriptor = new SourceTableDescriptor { Label = where };
            descriptor.SetSourceTableName(table.GetSourceName());
            // Receives the partition number, which is 0 for an unpartitioned table.
            descriptor.SetRetryCount(partition);
            WorkItemState item = new WorkItemState();
            item.SetWorkItemType(WorkItemType.CountRecords);
            item.SetSourceSlice(table.GetRunId());
            item.SetRecordCounter(descriptor);
            dispatcher.OnExportItem(item);
        }
    }
}
