/*
 * The handler of WorkItemType.CreateIndex. MetadataLoader renders an index's
 * statements into the definition's Columns (and its target name into Filter): the full form first,
 * then its ANSI variant and forms with fewer columns. They are tried in order on the current
 * database until one succeeds, as BatchExecutor does with the forms of a foreign key. Each
 * statement goes to LogRecordCount first; with options.GetAllowEmpty() the first is only logged.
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
                break;

            result = await db.ExecuteSqlSafeAsync(statement, options.GetMaxLength());
            if (result.Ok)
                break;
        }

        if (result.Failed)
            executor.LogMessage($"{index.GetFilter()}: {result.ErrorMessage}", null);

        return result;
    }
}
