/*
 * Sets the export source's item count to the number of tables. It then builds one column mapping
 * per replication table from that table's row-version source and target columns. Each mapping goes
 * to the export callback as the extras of a compare-by-row-version work item. Only after every
 * item is handed over does it await the drain and report success.
 */
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using MetaAdapter.Base.Model;
using ReplicationEngine.WorkItems;
using Util;

/// <summary>
/// Queues a row-version compare item for every replication table and waits for the queue to drain.
/// </summary>
internal static class MappingRunner
{
    /// <summary>
    /// Announces the item count, queues one compare item per table and awaits completion.
    /// </summary>
    internal static async Task<ResultTuple> RunMappingsAsync(IDatabase database, ReplicationTable[] links, ExportOptions context)
    {
        // The count is links.Length, one item per table. An empty array sets zero and still awaits
        // the drain and returns success.
        context.Source.SetTotalCount(links.Length);
        foreach (var link in links)
        {
            QueueCompareItem(link);
        }
        await context.DrainAsync();
        return ResultTuple.Success;

        void QueueCompareItem(ReplicationTable link)
        {
            var sourceColumn = link.VersioningColumn.SourceColumn2;
            var targetColumn = link.VersioningColumn.TargetColumn2;
            // Pairs the source name, column name and column type with the target's, and passes the
            // resolved target filter last.
            var mapping = new ColumnMapping(
                (QualifiedNameModel)link.GetSourceName(),
                sourceColumn.Name,
                sourceColumn.DataType.ColumnType,
                (QualifiedNameModel)link.GetTargetName(),
                targetColumn.Name,
                targetColumn.DataType.ColumnType,
                link.TargetWhereResolved);

            var onExportItem = context.OnExportItem;
            var state = new WorkItemState();
            // The item's type, the table's slice index and the mapping are all set before the
            // callback receives the state.
            state.SetWorkItemType(WorkItemType.CompareByRowVersion);
            state.SetSourceSlice(link.GetRunId());
            state.Extras = mapping;
            onExportItem(state);
        }
    }
}
