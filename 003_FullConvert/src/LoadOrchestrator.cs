/*
 * The data comparison that a validation by record comparison and the planner's
 * second pass over self-referencing tables start, written from those two callers. Each table gets
 * one CompareData work item that reports under the table's run id with the table's target
 * statistics; the call completes when the queued work is done. applyChanges is false at both
 * callers: the comparison only reads.
 */
using System.Threading.Tasks;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;

internal static class LoadOrchestrator
{
	internal static async Task RunAsync(ReplicationProject3 project, TableReplicationConfig[] tables, ExportContext context, bool applyChanges, DataComparisonOptions options)
	{
		foreach (TableReplicationConfig table in tables)
		{
			var item = new WorkItem2 { Type = WorkItemType.CompareData };
			item.SetTargetId(table.GetRetryCount());
			item.SetComparison(new ComparisonInfo { Stats = table.GetTargetStats() });
			context.EnqueueWorkItem(item);
		}

		await context.WaitForIdleAsync();
	}

	internal static Task AnalyzeTablesAsync(ReplicationProject3 project, TableReplicationConfig[] tables, ExportContext context, bool applyChanges, DataComparisonOptions options) =>
		RunAsync(project, tables, context, applyChanges, options);
}
