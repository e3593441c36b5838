/*
 * Keeps one debouncer and one throttler per key in static concurrent dictionaries, so calls from
 * anywhere with the same key share timing state. Int and Guid keys are converted to strings, so
 * the int 5 and the string "5" use the same entry. Both helpers remember only the latest payload
 * and action and run that action once on a thread-pool timer callback, not on the caller's thread.
 */
using System.Collections.Concurrent;
using System.Threading;
using Util;

namespace Util;


/// <summary>Helper providing throttleing and debouncing.</summary>
public static class RateLimiting
{
  /// <summary>
  /// Entries are added on first use of a key and are never removed here, so they live for the rest
  /// of the process.
  /// </summary>
  private static readonly ConcurrentDictionary<string, RateLimiting.Debouncer> debouncers = new ConcurrentDictionary<string, RateLimiting.Debouncer>();

  private static readonly ConcurrentDictionary<string, RateLimiting.Throttler> throttlers = new ConcurrentDictionary<string, RateLimiting.Throttler>();

  /// <summary>Debounces the execution of a given action.</summary>
  /// <remarks>Event is fired after the action has been debounced for the specified time. If the action is called within debounce time since last call, debouncing for the given payload is restared.</remarks>
  /// <example><code>
  /// //usage
  /// using Util;
  /// RateLimiting.Debounce(key: nameof(ListViewModel), 
  ///                       msInterval: 500, 
  ///                       payload: new { Entries = Entries, Filter = SearchText }, 
  ///                       debounceAction: this.OnSearchTextChanged);
  /// </code></example>
  public static void Debounce(int key, int msInterval, object payload, Action<object> throttleAction) => RateLimiting.Debounce(key.ToString(), msInterval, payload, throttleAction);

  /// <summary>Debounces the execution of a given action.</summary>
  /// <remarks>Event is fired after the action has been debounced for the specified time. If the action is called within debounce time since last call, debouncing for the given payload is restared.</remarks>
  /// <example><code>
  /// //usage
  /// using Util;
  /// RateLimiting.Debounce(key: nameof(ListViewModel), 
  ///                       msInterval: 500, 
  ///                       payload: new { Entries = Entries, Filter = SearchText }, 
  ///                       debounceAction: this.OnSearchTextChanged);
  /// </code></example>
  public static void Debounce(Guid key, int msInterval, object payload, Action<object> throttleAction) => RateLimiting.Debounce(key.ToString(), msInterval, payload, throttleAction);

  /// <summary>Debounces the execution of a given action.</summary>
  /// <remarks>Event is fired after the action has been debounced for the specified time. If the action is called within debounce time since last call, debouncing for the given payload is restared.</remarks>
  /// <example><code>
  /// //usage
  /// using Util;
  /// RateLimiting.Debounce(key: nameof(ListViewModel), 
  ///                       msInterval: 500, 
  ///                       payload: new { Entries = Entries, Filter = SearchText }, 
  ///                       debounceAction: this.OnSearchTextChanged);
  /// </code></example>
  public static void Debounce(string key, int msInterval, object payload, Action<object> debounceAction) => RateLimiting.debouncers.GetOrAdd(key, new RateLimiting.Debouncer()).Debounce(payload, msInterval, debounceAction);

  /// <summary>Throttles the execution of a given action.</summary>
  /// <remarks>Events are filered based on the given timeout. If a event is already executed within the given timeout, the event is ignored.</remarks>
  /// <example><code>
  /// using Util;
  /// RateLimiting.Throttle(key: nameof(ListViewModel), 
  ///                       msInterval: 800, 
  ///                       payload: new { Entries = Entries, Filter = SearchText }, 
  ///                       throttleAction: this.OnSearchTextChanged);
  /// </code></example>
  public static void Throttle(int key, int msInterval, object payload, Action<object> throttleAction) => RateLimiting.Throttle(key.ToString(), msInterval, payload, throttleAction);

  /// <summary>Throttles the execution of a given action.</summary>
  /// <remarks>Events are filered based on the given timeout. If a event is already executed within the given timeout, the event is ignored.</remarks>
  /// <example><code>
  /// //usage
  /// using Util;
  /// RateLimiting.Throttle(key: nameof(ListViewModel), 
  ///                       msInterval: 800, 
  ///                       payload: new { Entries = Entries, Filter = SearchText }, 
  ///                       throttleAction: this.OnSearchTextChanged);
  /// </code></example>
  public static void Throttle(Guid key, int msInterval, object payload, Action<object> throttleAction) => RateLimiting.Throttle(key.ToString(), msInterval, payload, throttleAction);

  /// <summary>Throttles the execution of a given action.</summary>
  /// <remarks>Events are filered based on the given timeout. If a event is already executed within the given timeout, the event is ignored.</remarks>
  /// <example><code>
  /// //usage
  /// using Util;
  /// RateLimiting.Throttle(key: nameof(ListViewModel), 
  ///                       msInterval: 800, 
  ///                       payload: new { Entries = Entries, Filter = SearchText }, 
  ///                       throttleAction: this.OnSearchTextChanged);
  /// </code></example>
  public static void Throttle(string key, int msInterval, object payload, Action<object> throttleAction) => RateLimiting.throttlers.GetOrAdd(key, new RateLimiting.Throttler()).Throttle(payload, msInterval, throttleAction);

  /// <summary>
  /// Runs the action once after msInterval milliseconds pass with no further call, using the
  /// payload from the last call. Example with 500 ms: calls at 0 and 300 ms restart the timer at
  /// 300, so the action runs once near 800 ms with the second payload.
  /// </summary>
  private sealed class Debouncer
  {
    private Timer timer;

    private Action<object> action;

    private object payload;

    public void Debounce(object payload, int msInterval, Action<object> action)
    {
      lock (this)
      {
        this.payload = payload;
        this.action = action;
        // Disposing the old timer cancels the pending run, which is what restarts the wait; the
        // timer's state argument identifies the timer so OnElapsed can ignore ticks of replaced ones.
        this.timer?.Dispose();
        // The period equals the interval, so the timer would tick again; OnElapsed disposes it on
        // the first tick.
        Timer[] current = new Timer[1];
        current[0] = this.timer = new Timer(new TimerCallback(this.OnElapsed), current, msInterval, msInterval);
      }
    }

    private void OnElapsed(object state)
    {
      Action<object> run;
      object runPayload;
      lock (this)
      {
        // A tick from a replaced timer, or one that arrives after the timer was already cleared,
        // does nothing, so one wait produces at most one invocation.
        if (this.timer == null || ((Timer[])state)[0] != this.timer)
          return;
        this.timer.Dispose();
        this.timer = null;
        run = this.action;
        runPayload = this.payload;
      }
      run?.Invoke(runPayload);
    }
  }

  /// <summary>
  /// Starts a window on the first call and runs the action once when the window ends, with the
  /// payload and action of the latest call made in it. Example with 800 ms: calls at 0, 100 and 700
  /// ms produce one run near 800 ms with the 700 ms payload; a call at 900 ms opens a new window.
  /// </summary>
  private sealed class Throttler
  {
    private Timer timer;

    private Action<object> action;

    private object payload;

    public void Throttle(object payload, int msInterval, Action<object> action)
    {
      this.payload = payload;
      this.action = action;
      // Calls during an open window only replace the stored payload and action; they never extend
      // the window.
      lock (this)
      {
        if (this.timer == null)
          this.timer = new Timer(new TimerCallback(this.OnElapsed), payload, msInterval, msInterval);
      }
    }

    private void OnElapsed(object state)
    {
      Action<object> run;
      object runPayload;
      lock (this)
      {
        this.timer?.Dispose();
        // Clearing the timer before invoking lets a call made from inside the action open the next
        // window.
        this.timer = null;
        run = this.action;
        runPayload = this.payload;
      }
      // A null payload from the latest call skips the run for that window.
      if (runPayload != null)
        run?.Invoke(runPayload);
    }
  }
}
