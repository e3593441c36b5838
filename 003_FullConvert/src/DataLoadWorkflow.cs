using System;
using System.Linq;
using System.Threading.Tasks;
using Util;

internal static class DataLoadWorkflow
{
    /// <summary>
    /// Queues a cleanup item for every table data load item and runs the work queue
    /// </summary>
    internal static async Task<ResultTuple> ExecuteDataLoad(ExportContext context)
    {
        // Get data load items
        WorkItem2[] loadItems = (await context.WorkQueue(new[] { ReplicationEngine.WorkItems.WorkItemType.LoadTableData })).ToArray();
        context.SetStepCount(loadItems.Length);

        // Create cleanup items
        int generation = -1;
        foreach(WorkItem2 item in loadItems)
        {
            LoadTableDataItem loadDetails = item.GetTableLoad();

            CleanupInfo cleanup = new CleanupInfo(loadDetails.TableName, loadDetails.StagingTableName, loadDetails.SourceTableCondition);
            WorkItem2 cleanupItem = new WorkItem2 { Type = ReplicationEngine.WorkItems.WorkItemType.CleanupDataLoad };
            cleanupItem.SetTargetId(item.GetTargetId());

            cleanupItem.SetGeneration(++generation);
            cleanupItem.Cleanup = cleanup;

            context.EnqueueWorkItem(cleanupItem);
        }

        // Run queued work items
        await context.WaitForIdleAsync();
        
        return ResultTuple.Success;    
    }
}
