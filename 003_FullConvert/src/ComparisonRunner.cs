/*
 * Schedules one row-version comparison work item per table mapping on an export context, then
 * awaits the submitted work and reports success.
 */
using System.Threading.Tasks;
using Meta;
using ReplicationEngine.WorkItems;
using Util;

internal static class ComparisonRunner
{
	internal static async Task<ResultTuple> RunComparisonAsync(TableReplicationConfig[] mappings, ExportContext context)
	{
		void Schedule(TableReplicationConfig mapping)
		{
			var sourceColumn = mapping.VersioningColumn.Source;
			var targetColumn = mapping.VersioningColumn.Target;

			// The key types are the versioning column's types as the loader sees them.
			var table = new BoundarySpec(
				mapping.Name,
				sourceColumn.Name,
				sourceColumn.DataType.Type,
				mapping.TargetName,
				targetColumn.Name,
				targetColumn.DataType.Type,
				mapping.MergedTargetWhere
			);

			var item = new WorkItem2 { Type = WorkItemType.CompareByRowVersion };
			item.SetTargetId(mapping.GetRetryCount());
			item.Policy = table;
			context.EnqueueWorkItem(item);
		}

		// The pending count is raised by the full number of mappings before any item is submitted.
		context.SetStepCount(mappings.Length);

		foreach (var mapping in mappings) {
			Schedule(mapping);
		}

		await context.WaitForIdleAsync();

		return ResultTuple.Success;
	}
}
