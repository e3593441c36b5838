/*
 * Shuts a data context down in order. It waits for queued commands, then disconnects the target
 * and all source databases concurrently, treating null entries as already done. After every
 * disconnect finishes, it forces a full garbage collection and reports success.
 */
using System.Collections.Generic;
using System.Threading.Tasks;

internal static class ShutdownHelper
{
    public static async Task<Util.ResultTuple> ShutdownAsync(DataContext server)
    {
        await server.WaitForCommandsAsync().ConfigureAwait(false);
        List<Task> shutdowntasks =
        [
            server.TargetDatabase?.DisconnectWithTimeout(true, server.ReportError) ?? Task.CompletedTask
        ];

        foreach (var database in server.GetSourceDatabases())
        {
            shutdowntasks.Add(database?.DisconnectWithTimeout(true, server.ReportError) ?? Task.CompletedTask);
        }

        // If any disconnect task faults, this await rethrows, so the collection and the success
        // result are skipped.
        await Task.WhenAll(shutdowntasks).ConfigureAwait(false);
        Util.Helper.FullGarbageCollect();

        return Util.Result.Successful;
    }
}
