/*
 * Ready-made Polly retry policies that catch any exception and retry twice, either 100 then 200 ms
 * apart or 1000 then 2000 ms apart, in sync and async forms. All four are built once at type
 * initialization and shared by every caller, and each reports its retries through OnRetry to the
 * debug log.
 */
using Polly;
using Polly.Retry;

namespace Util;


/// <summary>Helper methods for policies from Polly.dlll</summary>
/// <example><code>
/// //usage
/// using Util;
/// 
/// await PolicyHelper.RetryAsync.ExecuteAsync(async () => await DoSomethingAsync(param));
/// PolicyHelper.Retry.Execute(() => DoSomething(param));
/// 
/// </code></example>
public static class PolicyHelper
{
  private static readonly TimeSpan[] shortDelays = [TimeSpan.FromMilliseconds(100), TimeSpan.FromMilliseconds(200)];

  private static readonly TimeSpan[] longDelays = [TimeSpan.FromMilliseconds(1000), TimeSpan.FromMilliseconds(2000)];

  /// <summary>
  /// Each execution runs up to three times: the first attempt plus one retry per delay; if the
  /// third attempt also throws, Polly rethrows that exception to the caller.
  /// </summary>
  private static readonly Policy retry = Policy.Handle<Exception>().WaitAndRetry(PolicyHelper.shortDelays, new Action<Exception, TimeSpan, int, Context>(PolicyHelper.OnRetry));

  private static readonly AsyncRetryPolicy retryAsync = Policy.Handle<Exception>().WaitAndRetryAsync(PolicyHelper.shortDelays, new Action<Exception, TimeSpan, int, Context>(PolicyHelper.OnRetry));

  private static readonly Policy retryLong = Policy.Handle<Exception>().WaitAndRetry(PolicyHelper.longDelays, new Action<Exception, TimeSpan, int, Context>(PolicyHelper.OnRetry));

  private static readonly AsyncRetryPolicy retryLongAsync = Policy.Handle<Exception>().WaitAndRetryAsync(PolicyHelper.longDelays, new Action<Exception, TimeSpan, int, Context>(PolicyHelper.OnRetry));

  private static void OnRetry(Exception exception, TimeSpan delay, int retryNumber, Context context)
  {
    Helper.DebugLog($"Retry {retryNumber}.. ", (string) null);
    // The exception itself is logged only on the final retry; this also holds for the long
    // policies because both delay arrays have two entries, so retryNumber 2 is always the last
    // retry.
    if (retryNumber != PolicyHelper.shortDelays.Length)
      return;
    Helper.DebugLog<Exception>(exception);
  }

  private static void OnConnectionRetry(Exception exception, TimeSpan delay, int retryNumber, Context context)
  {
    Helper.DebugLog<Exception>(exception, mode: "Flurl - Connection error");
    Helper.DebugLog($"Retry {retryNumber}.. ", (string) null);
  }

  /// <summary>
  /// Wait and retry. ms per attempt:   100, 200
  /// </summary>
  public static Policy Retry => PolicyHelper.retry;

  /// <summary>
  /// Wait and retry. ms per attempt:   100, 200
  /// </summary>
  public static AsyncRetryPolicy RetryAsync => PolicyHelper.retryAsync;

  /// <summary>
  /// Wait and retry. ms per attempt:   1000, 2000
  /// </summary>
  public static Policy RetryLong => PolicyHelper.retryLong;

  /// <summary>
  /// Wait and retry. ms per attempt:   1000, 2000
  /// </summary>
  public static AsyncRetryPolicy RetryLongAsync => PolicyHelper.retryLongAsync;
}
