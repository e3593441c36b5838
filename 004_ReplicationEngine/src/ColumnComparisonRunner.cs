/*
 * Turns each table's versioning column pair into a CompareByRowVersion work item, hands the items
 * to the job's export callback, then waits for the job to drain and always reports success.
 */
#nullable enable
using System;
using System.Threading.Tasks;
using Meta;
using Meta.Model;
using MetaAdapter.Base.Model;
using ReplicationEngine.WorkItems;
using Util;

/// <summary>
/// Queues a row version comparison for each table and waits until all of them are processed
/// </summary>
internal static class ColumnComparisonRunner
{
    internal static async Task<ResultTuple> CompareAsync(ReplicationTable[] tables, ExportOptions job)
    {
        // The total is set to the table count before anything is queued; an empty array sets zero,
        // queues nothing and still drains.
        job.Source.SetTotalCount(tables.Length);

        foreach (var table in tables)
        {
          EnqueueComparison(table);
        }

        await job.DrainAsync();
        return ResultTuple.Success;

        void EnqueueComparison(ReplicationTable table)
        {
            TableColumn sourceColumn = table.VersioningColumn.SourceColumn2;
            TableColumn targetColumn = table.VersioningColumn.TargetColumn2;

            // Both data types must be ColumnDataTypeDef or the casts throw; the mapping also
            // carries the resolved target filter.
            var mapping = new ColumnMapping(
                (QualifiedNameModel)table.GetSourceName(),
                sourceColumn.Name,
                sourceColumn.DataType.ColumnType,
                (QualifiedNameModel)table.GetTargetName(),
                targetColumn.Name,
                targetColumn.DataType.ColumnType,
                table.TargetWhereResolved);

            Action<WorkItemState> onExportItem = job.OnExportItem;
            var item = new WorkItemState();
            item.SetWorkItemType(WorkItemType.CompareByRowVersion);
            item.SetSourceSlice(table.GetRunId());
            item.Extras = mapping;
            onExportItem(item);
        }
    }
}
