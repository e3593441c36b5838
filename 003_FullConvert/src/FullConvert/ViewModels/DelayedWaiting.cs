/*
 * Shows a busy state only when the work it covers lasts longer than a delay: the waiting screen
 * starts with the message once the delay has passed, and Dispose ends it (or cancels the start when
 * the work finished first).
 */
namespace FullConvert.ViewModels;

public sealed class DelayedWaiting : IDisposable
{
    private readonly WaitingViewModel waiting;
    private readonly CancellationTokenSource cancellation = new();
    private readonly Lock gate = new();
    private bool started;
    private bool disposed;

    public DelayedWaiting(WaitingViewModel waiting, string message, int delayMilliseconds)
    {
        this.waiting = waiting;
        _ = StartAfterDelayAsync(message, delayMilliseconds);
    }

    private async Task StartAfterDelayAsync(string message, int delayMilliseconds)
    {
        try
        {
            await Task.Delay(delayMilliseconds, cancellation.Token).ConfigureAwait(false);
        }
        catch (OperationCanceledException)
        {
            return;
        }

        lock (gate)
        {
            if (disposed) return;
            started = true;
            waiting.Start(message);
        }
    }

    public void Dispose()
    {
        lock (gate)
        {
            if (disposed) return;
            disposed = true;
            cancellation.Cancel();
            if (started) waiting.Done();
        }
    }
}
