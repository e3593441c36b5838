/*
 * Runs an action on a dedicated thread and logs its exceptions through Helper.DebugLog. The task
 * completes when the action ends or the timeout passes, whichever comes first.
 */
namespace Util.Extensions;

public static class ActionExtensions
{
    public static async Task RunWithTimeout(this Action action, int timeoutMs)
    {
        Thread? thread = null;

        if (action is not null)
        {
            var task = Task.Factory.StartNew(() =>
            {
                thread = Thread.CurrentThread;
                try
                {
                    action();
                }
                catch (Exception ex)
                {
                    Helper.DebugLog(ex);
                }
            }, TaskCreationOptions.LongRunning); // LongRunning - because that's possible

            // On timeout the thread is interrupted, which takes effect only once it blocks in a
            // wait, sleep or join. The action is not awaited any further.
            if (await Task.WhenAny(task, Task.Delay(timeoutMs)) != task)
            {
                // timeout logic
                thread?.Interrupt();
            }
        }
    }
}
