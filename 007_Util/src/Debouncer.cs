using System.Timers;
using Timer = System.Timers.Timer;

namespace Util;

/// <summary>
/// Runs only the last action given to Update, once the delay passes with no further Update; each
/// call replaces the action and restarts the one-shot timer.
/// </summary>
public class Debouncer : IDisposable
{
    private readonly Timer timer;
    private Action? action;
    private readonly Lock workLock = new();

    public Debouncer(TimeSpan delay)
    {
        timer = new(delay);
        timer.Stop();
        timer.Elapsed += Timer_Elapsed;
        timer.AutoReset = false;
    }

    public void Update(Action action)
    {
        using (workLock.EnterScope())
        {
            this.action = action;
        }
        timer.Stop();
        timer.Start();
    }

    private void Timer_Elapsed(object? sender, ElapsedEventArgs e)
    {
        // With a 300 ms delay and updates at 0, 100 and 250 ms, only the third action runs, near
        // 550 ms, on a thread-pool thread.
        action!();
    }

    public void Dispose()
    {
        timer?.Dispose();
        GC.SuppressFinalize(this);
    }
}
