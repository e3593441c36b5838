using System.Collections.Generic;
using System.Threading.Tasks;

internal static class ShutdownHelper
{
    public static async Task<Util.ResultTuple> ShutdownAsync(DataContext server)
    {
        await server.hjl().ConfigureAwait(false);
        List<Task> shutdowntasks =
        [
            server.pem?.DisconnectWithTimeout(true, server.hiv) ?? Task.CompletedTask
        ];

        foreach (var database in server.hij())
        {
            shutdowntasks.Add(database?.DisconnectWithTimeout(true, server.hiv) ?? Task.CompletedTask);
        }

        await Task.WhenAll(shutdowntasks).ConfigureAwait(false);
        Util.Helper.FullGarbageCollect();

        return Util.Result.Successful;
    }
}
