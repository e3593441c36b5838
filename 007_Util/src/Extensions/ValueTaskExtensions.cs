/*
 * Extension helpers that run a ValueTask either detached or to completion on the calling thread.
 * The wait variants turn the ValueTask into a Task and hand it on, together with the optional
 * onError callback, to the Task form of RunAndWait.
 */
using System;
using System.Threading.Tasks;

namespace Util.Extensions
{
    // Usage: Anything that returns a ValueTask can be converted into one that runs and forgets the task, regardless return value and regardless of an exception, by calling this.
    [System.Diagnostics.DebuggerStepThrough()]
    public static class ValueTaskExtensions
    {
        public static void RunAndForget(this ValueTask item)
        {
            item.ConfigureAwait(false);
        }

        public static void RunAndWait(this ValueTask item, Action<Task> onError = null)
        {
            // The ValueTask is converted with AsTask because the Task form of RunAndWait is the
            // one that takes the onError callback.
            item.AsTask().RunAndWait(onError);
        }

        public static void RunAndWait<T>(this ValueTask<T> item, Action<Task> onError = null)
        {
            item.AsTask().RunAndWait(onError);
        }

        public static void RunSync(this ValueTask item)
        {
            // The await runs inside Task.Run, on the thread pool, so its continuation never needs
            // the blocked caller's synchronization context; any failure surfaces wrapped in an
            // AggregateException.
            Task.Run(async () => await item).Wait();
        }

        public static T RunSync<T>(this ValueTask<T> item)
        {
            return Task.Run(async () => await item).Result;
        }

        public static async ValueTask HandleNull(ValueTask? item)
        {
            // A null item is replaced by an already completed task, so awaiting it finishes at
            // once.
            await (item ?? ValueTask.CompletedTask);
        }
    }
}
