/*
 * Runs one SQL text on the executor's current database alone when source.IsEnabled is set, or otherwise
 * on every database the executor lists, all at once. Each run logs its own failure through the
 * executor without stopping the others. The method returns Success once every task has ended, and
 * Task.WhenAll rethrows any exception a task throws.
 */
namespace FullConvertConsole;

using System.Collections.Generic;
using System.Threading.Tasks;
using Meta.Interfaces;
using Util;

public static class ParallelRunner
{
    public static async Task<ResultTuple> RunOnAllDatabases(WorkItemExecutor service, SqlFormatOptions source, NameOptions options)
    {
        List<Task> tasks = [];

        if (source.IsEnabled)
        {
            tasks.Add(ExecuteSqlAsync(source.Format, service.CurrentDatabase, options.GetMaxLength(), service));
        }
        else
        {
            foreach (var database in service.GetDatabases())
            {
                tasks.Add(ExecuteSqlAsync(source.Format, database, options.GetMaxLength(), service));
            }
        }

        await Task.WhenAll(tasks);

        return ResultTuple.Success;
    }

    private static async Task ExecuteSqlAsync(string sql, IDatabase database, int maxLength, WorkItemExecutor service)
    {
        var result = await database.ExecuteSqlSafeAsync(sql, maxLength);
        if (result.Failed)
        {
            service.LogMessage(result.ErrorMessage, null);
        }
    }
}
