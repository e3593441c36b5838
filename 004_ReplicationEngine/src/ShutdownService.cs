/*
 * Cancels the executor's commands first, then disconnects the current and every listed database in
 * parallel, waits for all, forces a full garbage collection and reports success.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using Util;

internal static class ShutdownService
{
    public static async Task<ResultTuple> ShutdownAsync(WorkItemExecutor executor)
    {
        await executor.CancelAllCommandsAsync();

        var tasks = new List<Task>();
        // Null databases add a completed task, so WhenAll never receives null.
        tasks.Add(executor.CurrentDatabase?.DisconnectWithTimeout(true, executor.LogMessage) ?? Task.CompletedTask);
        foreach (var database in executor.GetDatabases())
        {
            tasks.Add(database?.DisconnectWithTimeout(true, executor.LogMessage) ?? Task.CompletedTask);
        }

        await Task.WhenAll(tasks);
        Helper.FullGarbageCollect();
        return (ResultTuple)Result.Successful;
    }
}
