/*
 * Builds a compare-sanitize work item from a comparison task, passes it to the options' compact
 * callback and returns success at once.
 */
using ReplicationEngine.WorkItems;
using Util;

public static class CompareSanitizeScheduler
{
	public static Task<ResultTuple> ScheduleCompareSanitize(ComparisonTask item, ExportOptions options)
	{
		var creator = new WorkItemState();
		creator.SetWorkItemType(WorkItemType.CompareSanitize);
		// A random non-negative partition is chosen on every call.
		creator.SetTargetPartition(Random.Shared.Next());
		creator.SetSourceSlice(item.Runner.IdRunTable);
		creator.SetCompareData(item);
		
		var result = creator;
		options.OnCompactItem(result);

		return ResultTuple.SuccessTask;
	}
}
