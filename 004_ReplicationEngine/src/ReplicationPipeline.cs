/*
 * Added (issue 9): the handler of WorkItemType.CreateIndex. MetadataLoader renders an index's
 * statements into the definition's Columns (and its target name into Filter); they run in order on
 * the current database and stop at the first failure. Each statement goes to LogRecordCount first;
 * with options.GetAllowEmpty() they are only logged, as in the other statement handlers.
 */
using System.Threading.Tasks;
using Util;

public static class ReplicationPipeline
{
    public static async Task<ResultTuple> RunPipelineAsync(WorkItemExecutor executor, IndexDefinition2 index, NameOptions options)
    {
        var db = executor.CurrentDatabase;
        var result = ResultTuple.Success;
        foreach (var statement in index.GetColumns() ?? [])
        {
            executor.LogRecordCount(statement, 0, 0);
            if (options.GetAllowEmpty())
                continue;

            result = await db.ExecuteSqlSafeAsync(statement, options.GetMaxLength());
            if (result.Failed)
            {
                executor.LogMessage($"{index.GetFilter()}: {result.ErrorMessage}", null);
                break;
            }
        }

        return result;
    }
}
