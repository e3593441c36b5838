/*
 * Queues one cleanup work item for each pending table-load run task, reporting their count first.
 * It then waits for the queue to drain before returning success.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using ReplicationEngine.WorkItems;
using Util;

internal static class DataLoadCleanup
{
	internal static async Task<ResultTuple> CleanupDataLoadAsync(ExportOptions options)
	{
		var lrunTasks = await options.Source.ListWorkItemsAsync(WorkItemType.LoadTableData);

		// The tasks are materialized once, so the reported count and the loop see the same items.
		var lruns = lrunTasks.ToArray();
		options.Source.IncreaseMaximum(lruns.Length);
		var index = -1;
		foreach (var lrun in lruns)
		{
			var loadInfo = lrun.GetLoadTableInfo();

			var cleanupLoad = new QualifiedNameMapping(loadInfo.SourceTable, loadInfo.TargetTable, loadInfo.TempTableName);
			var cleanupDataLoadWorkItem = new WorkItemState();
			cleanupDataLoadWorkItem.SetWorkItemType(WorkItemType.CleanupDataLoad);
			cleanupDataLoadWorkItem.SetSourceSlice(lrun.GetSourceSlice());
			// Priorities run 0, 1, 2 and so on, in the order the pending tasks were returned.
			cleanupDataLoadWorkItem.SetPriority(++index);
			cleanupDataLoadWorkItem.CleanupLoad = cleanupLoad;

			options.OnExportItem(cleanupDataLoadWorkItem);

		}

		await options.DrainAsync();

		return ResultTuple.Success;
	}
}
