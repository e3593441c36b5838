/*
 * Loads the pending index and foreign key work items from the export source and queues them in two
 * separate batches. Each kind is kept only together with its enable setting from the replication
 * settings. Both counts are added to the source's total before any item is queued, so progress is
 * measured against the full amount. Every index item is queued and drained before any foreign key
 * item is queued.
 */
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Util.Extensions;

internal static class WorkItemProcessor
{
	internal static async Task<Util.ResultTuple> ProcessWorkItemsAsync(ReplicationSettings req, ExportOptions diffs)
	{
		// One call fetches both kinds, and the kinds are then split locally by GetWorkItemType.
		WorkItemState[] array = (await diffs.Source.ListWorkItemsAsync(new ReplicationEngine.WorkItems.WorkItemType[2]
		{
			ReplicationEngine.WorkItems.WorkItemType.CreateIndex,
			ReplicationEngine.WorkItems.WorkItemType.CreateForeignKey
		})).ToArray();
		WorkItemState[] indexes = array.WhereAndTrue((WorkItemState a) => a.GetWorkItemType() == ReplicationEngine.WorkItems.WorkItemType.CreateIndex, req.GetIndexesEnabled()).ToArray();
		WorkItemState[] foreignKeys = array.WhereAndTrue((WorkItemState a) => a.GetWorkItemType() == ReplicationEngine.WorkItems.WorkItemType.CreateForeignKey, req.GetForeignKeysEnabled()).ToArray();
		// The total is added once for both batches, before processing starts.
		diffs.Source.IncreaseMaximum(indexes.Length + foreignKeys.Length);
		await ProcessItemsAsync(indexes);
		// The second batch starts only after the first has been fully drained.
		await ProcessItemsAsync(foreignKeys);
		return Util.ResultTuple.Success;
		async Task ProcessItemsAsync(IEnumerable<WorkItemState> items)
		{
			// Items are handed to OnExportItem one by one. DrainAsync then waits for the queued
			// work before this batch is treated as done.
			items.ForEach(diffs.OnExportItem);
			await diffs.DrainAsync();
		}
	}
}
