/*
 * Success-or-failure value that carries an optional message and exception; failures trim their
 * message and write it to the debug log with the calling member's name when they are created.
 * Shared Successful and Failed instances and pre-built tasks avoid allocating for the common
 * cases, and a Result converts to bool so it can be tested directly in an if, with null counting
 * as false.
 */
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Text;
using Util.Extensions;



namespace Util;



/// <summary>Represents the success or failure of an operation, including an optional message and exception if the operation failed.</summary>
/// <remarks>Use the Result class to accurately communicate the outcome of operations that may succeed or fail,
/// including the reason for failure if applicable...</remarks>
/// <example><code>
/// //usage
/// public Result DoSomething()
/// {
///   if (invalidInput)
///     return Result.Failure("Invalid input"); 
///     
///   return Result.Successful;
/// }
/// </code></example>
public partial record Result
{
  /// <summary>
  /// Defaults to false; only the parameterless constructor sets it, so every other constructor
  /// produces a failure.
  /// </summary>
  private readonly bool isSuccess;
  /// <summary>
  /// As a record, two results compare equal when their success flag, message and exception are all
  /// equal.
  /// </summary>
  private readonly string message;
  private readonly Exception exception;

  /// <summary>Successful result</summary>
  protected Result() => this.isSuccess = true;

  /// <summary>Failed result</summary>
  /// <param name="message"></param>
  /// <param name="callerName">Method name to log usage (do not spedify).</param>
  protected Result(string message, [CallerMemberName] string callerName = null)
  {
    this.isSuccess = false;
    // Example: "  Not found " is stored as "Not found"; a null message stays null.
    this.Message = message?.Trim();
    // Logging happens here, so every failure built through these constructors, including those
    // from FailureTask and FromMessage, is logged once at creation.
    Helper.DebugLog("Operation Failed. ", this.Message, callerName);
  }

  /// <summary>Failed result</summary>
  /// <param name="message"></param>
  /// <param name="exception"></param>
  /// <param name="callerName">Method name to log usage (do not spedify).</param>
  protected Result(string message, Exception exception, [CallerMemberName] string callerName = null)
    : this(message, callerName)
    => this.exception = exception;

  /// <summary>
  /// Static fields initialize in textual order, so this must precede successfulTask and failedTask
  /// must follow failed, or the tasks would wrap null.
  /// </summary>
  private static readonly Result successful = new Result();

  private static readonly Task<Result> successfulTask = Task.FromResult<Result>(Result.Successful);

  /// <summary>
  /// The second argument binds to callerName, so Failed has a null Message and the text appears
  /// only as the caller name in the debug log written when the type is initialized.
  /// </summary>
  private static readonly Result failed = Result.Failure((string) null, "Operation Failed.");

  private static readonly Task<Result> failedTask = Result.Failed.ToTask<Result>();

  /// <summary>True if succesful.</summary>
  public bool IsSuccess => this.isSuccess;

  /// <summary>True if failed.</summary>
  public bool IsFailure => !this.IsSuccess;

  /// <summary>Error message.</summary>
  public string Message { get => this.message; private init => this.message = value; }

  /// <summary>Exeption that occured, if any.</summary>
  public Exception Exception => this.exception;

  /// <summary>Failed result</summary>
  /// <param name="exception"></param>
  /// <param name="callerName">Method name to log usage (do not spedify).</param>
  public static Result Failure(Exception exception, [CallerMemberName] string callerName = null) => new Result(exception, callerName);

  /// <summary>Failed result</summary>
  /// <param name="message"></param>
  /// <param name="callerName">Method name to log usage (do not spedify).</param>
  public static Result Failure(string message, [CallerMemberName] string callerName = null) => new Result(message, callerName);

  /// <summary>Failed result.</summary>
  /// <param name="message"></param>
  /// <param name="exception"></param>
  /// <param name="callerName">Method name to log usage (do not spedify).</param>
  public static Result Failure(
    string message,
    Exception exception,
    [CallerMemberName] string callerName = null)
    => new Result(message, exception, callerName);

  /// <summary>Failed Task result.</summary>
  /// <param name="message"></param>
  /// <param name="callerName">Method name to log usage (do not spedify).</param>
  public static Task<Result> FailureTask(string message, [CallerMemberName] string callerName = null) => new Result(message, callerName).ToTask<Result>();

  /// <summary>Succesful result.</summary>
  /// <param name="message"></param>
  public static Result Success(string message) => new Result() { Message = message };

  /// <summary>Successful result.</summary>
  public static Result Successful => Result.successful;

  /// <summary>Successful result.</summary>
  public static Task<Result> SuccessfulTask => Result.successfulTask;

  /// <summary>Successful result.</summary>
  /// <returns>Successful result.</returns>
  public static ValueTask<Result> SuccessfulValueTask => ValueTask.FromResult<Result>(Result.Successful);

  /// <summary>Failed result.</summary>
  public static Result Failed => Result.failed;

  /// <summary>Failed result.</summary>
  public static Task<Result> FailedTask => Result.failedTask;

  /// <summary>String message to result.</summary>
  /// <param name="message"></param>
  public static Result FromMessage(StringBuilder message)
  {
    // Any non-empty text means failure, with "ConvertString" recorded as the caller name; null or
    // empty gives the shared Successful. Example: " " has length 1, so it fails with an empty
    // message after trimming.
    return message?.Length > 0 ? Result.Failure(message.ToString(), "ConvertString") : Result.Successful;
  }

  /// <summary>String message to result.</summary>
  /// <param name="message"></param>
  public static Result FromMessage(string message)
  {
    return message?.Length > 0 ? Result.Failure(message, "ConvertString") : Result.Successful;
  }

  /// <summary>Converts Result to bool.</summary>
  /// <param name="item">Result to convert.</param>
  public static implicit operator bool([NotNullWhen(true)] Result item) => item?.IsSuccess ?? false;
}
