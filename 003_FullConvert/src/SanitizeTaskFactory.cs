/*
 * Queues one sanitize comparison work item for a table, using a random source id and the target's
 * run-table id. It returns an already completed success task without waiting for the item.
 */
using System;
using System.Threading.Tasks;
using ReplicationEngine.WorkItems;
using Util;

public static class SanitizeTaskFactory
{
	public static Task<ResultTuple> CreateSanitizeTask(ComparisonInfo table, ExportContext context)
	{
		var item = new WorkItem2 { Type = WorkItemType.CompareSanitize };
		item.SetSourceId(Random.Shared.Next());
		item.SetTargetId(table.Stats.IdRunTable);
		item.SetComparison(table);
		context.EnqueueWorkItem(item);
		return ResultTuple.SuccessTask;
	}
}
