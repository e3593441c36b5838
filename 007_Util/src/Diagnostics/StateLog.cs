/*
 * Logs changes in sampled system state while logging is on and at least one run is active. Start
 * and Stop flip the on switch, and RunStarted and RunFinished keep a run count; the timer runs
 * only while both hold, and _lock guards these fields. The _sampling flag lets only one of the
 * timer sample, the opening full sample and the closing sample run at a time. A value is logged
 * when it is new or has moved by at least its epsilon, unless the sample is full.
 */
using System.Globalization;

namespace Util.Diagnostics;

public static class StateLog
{
    public const string Prefix = "SYSSTATE";

    private static Timer? _timer;
    private static ComputeSample? _previous;
    private static readonly Lock _lock = new();
    private static Dictionary<string, double> _lastValues = new();
    private static int _tick;
    private static int _runCount;
    private static volatile int _sampling;
    private static bool _running;
    private static int _failures;

    public static void Start()
    {
        try
        {
            Log(Prefix, $"System clock start: sample every {10}s, full every {60}s");
            using (_lock.EnterScope())
            {
                _running = true;
                if (_runCount > 0)
                    StartClockPulse();
            }
            _ = Task.Run(StartupReport.Run);
        }
        catch (Exception e)
        {
            Log($"{Prefix} Error", e.Message);
        }
    }

    /// <summary>
    /// The run count is kept, so a later Start resumes sampling if runs are still active.
    /// </summary>
    public static void Stop()
    {
        using (_lock.EnterScope())
        {
            _running = false;
            StopPulse();
        }
    }

    public static void RunStarted()
    {
        using (_lock.EnterScope())
        {
            _runCount++;
            if (_running && _runCount == 1)
                StartClockPulse();
        }
    }

    /// <summary>
    /// Extra calls clamp at zero. When the last run ends while a timer was running, one closing
    /// sample with the full flag is started after the lock is released.
    /// </summary>
    public static void RunFinished()
    {
        using (_lock.EnterScope())
        {
            _runCount = Math.Max(0, _runCount - 1);
            if (_runCount > 0 || _timer == null)
                return;
            StopPulse();
        }
        _ = Task.Run(WaitForNextSample);
    }

    /// <summary>
    /// Does nothing if a timer already exists. Resets the diff state and fires every 10 s starting
    /// 10 s from now. It also takes an opening sample on the thread pool at once, so the first tick
    /// has a base to diff against.
    /// </summary>
    private static void StartClockPulse()
    {
        if (_timer != null) return;

        _previous = null;
        _lastValues = new();
        _tick = 1;
        _failures = 0;
        _timer = new Timer(ForceSample, null, TimeSpan.FromSeconds(10), TimeSpan.FromSeconds(10));
        _ = Task.Run(ForceFullSample);
    }

    private static void StopPulse()
    {
        _timer?.Dispose();
        _timer = null;
    }

    internal static void Log(string subsystem, string payload)
    {
        Helper.DebugLog($"-> SYSSTATE", $"{subsystem}: {Sanitize(payload)}", null);
    }

    private static string Sanitize(string s) =>
        s.Contains('{') || s.Contains('}') ? s.Replace('{', '(').Replace('}', ')') : s;

    /// <summary>
    /// Skips if another sample is running. _tick starts at 1 and grows with each diffed sample, so
    /// the samples at 6, 12 and so on carry the full flag. Three failures in a row stop the timer;
    /// a success resets the count.
    /// </summary>
    private static void ForceSample(object? _)
    {
        if (Interlocked.Exchange(ref _sampling, 1) == 1) return;

        try
        {
            LogCoreState(_tick % 6 == 0);
            _failures = 0;
        }
        catch (Exception e)
        {
            if (++_failures < 3) return;
            Log($"{Prefix} Warning", $"{_failures}: Disabling timer after repeated sampling:, {e.Message}");

            using (_lock.EnterScope())
                StopPulse();
        }
        finally
        {
            Interlocked.Exchange(ref _sampling, 0);
        }
    }


    private static void LogCoreState(bool first)
    {
        var next = ComputeSample.TakeSample(first);
        var curr = _previous;
        _previous = next;
        if (curr == null) return;

        _tick++;
        var changes = ComputeMetricBuilder.Compare(next, curr);
        var msg = LogChanges(changes, first);

        if (msg != null)
            Log($"{Prefix} Delta", msg);
    }

    private static void ForceFullSample()
    {
        if (Interlocked.Exchange(ref _sampling, 1) == 1) return;

        try
        {
            var first = ComputeSample.TakeSample(true);
            var fullMsg = LogChanges(ComputeMetricBuilder.Snapshot(first), true);
            if (fullMsg != null)
                Log($"{Prefix} Delta", fullMsg);

            // The second sample, 250 ms later, is stored in _previous as the base for the first
            // timer tick.
            Thread.Sleep(250);
            var msg = LogChanges(
                ComputeMetricBuilder.Compare(
                    _previous = ComputeSample.TakeSample(true), 
                    first
                ),
                true
            );
            
            if (msg != null)
                Log($"{Prefix} Delta", msg);
        }
        catch (Exception e)
        {
            Log($"{Prefix} Error", e.Message);
        }
        finally
        {
            Interlocked.Exchange(ref _sampling, 0);
        }
    }

    /// <summary>
    /// Tries for about 2 s, 40 times at 50 ms, to claim the sampling flag, then gives up without
    /// logging.
    /// </summary>
    private static void WaitForNextSample()
    {
        for (var i = 0; i < 40; ++i)
        {
            if (Interlocked.Exchange(ref _sampling, 1) == 0)
            {
                try
                {
                    LogCoreState(true);
                    return;
                }
                catch (Exception e)
                {
                    Log($"{Prefix} Error", e.Message);
                    return;
                }
                finally
                {
                    Interlocked.Exchange(ref _sampling, 0);
                }
            }
            Thread.Sleep(50);
        }
    }

    /// <summary>
    /// Without forceFull, a value within Epsilon of its last logged value is skipped and the stored
    /// value stays put. With last 10.0 and epsilon 0.5, a new 10.3 is dropped and 10.6 is logged
    /// and stored. The output is space-separated name=value pairs in the invariant culture, or null
    /// when nothing is left.
    /// </summary>
    private static string? LogChanges(List<ComputeMetric> deltas, bool forceFull)
    {
        var sb = new System.Text.StringBuilder();
        foreach (var d in deltas)
        {
            if (!forceFull && _lastValues.TryGetValue(d.Name, out double last))
                if (Math.Abs(d.ValueNum - last) < d.Epsilon)
                    continue;

            _lastValues[d.Name] = d.ValueNum;
            if (sb.Length > 0)
                sb.Append(' ');
            sb.Append(d.Name).Append('=').Append(d.ValueNum.ToString(d.Format, CultureInfo.InvariantCulture));
        }
        return sb.Length == 0 ? null : sb.ToString();
    }

}
