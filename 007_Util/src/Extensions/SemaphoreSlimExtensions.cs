/*
 * Runs work while holding a SemaphoreSlim. Each overload waits asynchronously, then runs or awaits
 * the work, and releases in a finally block, so an action that throws still frees its slot.
 */
using System.Threading;

namespace Util.Extensions;

public static class SemaphoreSlimExtensions
{
    public static async Task WaitSafeAsync(this SemaphoreSlim item, Action action)
    {
        await item.WaitAsync();
        try
        {
            action();
        }
        finally
        {
            item.Release();
        }
    }

    public static async Task WaitSafeAsync(this SemaphoreSlim item, Func<Task> action)
    {
        await item.WaitAsync();
        try
        {
            await action();
        }
        finally
        {
            item.Release();
        }
    }

    /// <summary>
    /// The caller creates the task before this call, so it may start running before the wait; only
    /// the awaiting happens inside the lock.
    /// </summary>
    public static async Task WaitSafeAsync(this SemaphoreSlim item, Task action)
    {
        await item.WaitAsync();
        try
        {
            await action;
        }
        finally
        {
            item.Release();
        }
    }
}
