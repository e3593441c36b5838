/*
 * Outcome of a job step as the other parts pass it around: success, cancellation or failure with a
 * message, a title (caption), an exception and details. Failures are written to the debug log when
 * they are made, as Result does. A Result converts to it, and it converts to a Result.
 */
using System.Runtime.CompilerServices;
using System.Text;

namespace Util;

public record ResultTuple
{
    // New instances each time: IsWarning is settable, so a shared instance would carry it over.
    private static ResultTuple success => new();
    private static ResultTuple canceled => new() { Ok = false, Cancelled = true };
    private static ResultTuple fail => new() { Ok = false };

    /// <summary>A successful result.</summary>
    public ResultTuple() => Ok = true;

    /// <summary>True when the step succeeded.</summary>
    public bool Ok { get; init; }

    /// <summary>True when the step was cancelled.</summary>
    public bool Cancelled { get; init; }

    /// <summary>True when the step failed (neither succeeded nor was cancelled).</summary>
    public bool Failed => !Ok && !Cancelled;

    /// <summary>The message (of a failure, or a success that carries one).</summary>
    public string Message { get; init; }

    /// <summary>The failure's message.</summary>
    public string ErrorMessage => Message;

    /// <summary>Title (caption) of the message.</summary>
    public string Title { get; init; }

    public Exception Exception { get; init; }

    /// <summary>More about the failure (the exception's details when one is given).</summary>
    public string Details { get; init; }

    /// <summary>A web address that tells more.</summary>
    public string Link { get; init; }

    /// <summary>A warning that comes with the outcome.</summary>
    public string Warning { get; init; }

    public bool HasWarning() => !string.IsNullOrWhiteSpace(Warning);

    /// <summary>True when the caller has downgraded a failure to a warning (the run goes on).</summary>
    public bool IsWarning { get; set; }

    public static ResultTuple Success => success;

    public static Task<ResultTuple> SuccessTask => Task.FromResult(success);

    public static ResultTuple Canceled => canceled;

    public static Task<ResultTuple> CanceledTask => Task.FromResult(canceled);

    /// <summary>A failure with no message.</summary>
    public static ResultTuple Fail => fail;

    public static ResultTuple Failure(string message, string title = null, [CallerMemberName] string callerName = null)
        => Make(message, null, title, callerName);

    public static ResultTuple Failure(Exception exception, string title = null, [CallerMemberName] string callerName = null)
        => Make(exception?.Message, exception, title, callerName);

    public static ResultTuple Failure(string message, Exception exception, string title = null, [CallerMemberName] string callerName = null)
        => Make(message, exception, title, callerName);

    public static Task<ResultTuple> FailureTask(string message, string title = null, [CallerMemberName] string callerName = null)
        => Task.FromResult(Make(message, null, title, callerName));

    public static Task<ResultTuple> FailureTask(Exception exception, string title = null, [CallerMemberName] string callerName = null)
        => Task.FromResult(Make(exception?.Message, exception, title, callerName));

    /// <summary>Any text means failure with that text; none means success.</summary>
    public static ResultTuple FromMessage(string message, string title = null)
        => string.IsNullOrEmpty(message) ? success : Make(message, null, title, nameof(FromMessage));

    public static ResultTuple FromMessage(StringBuilder message, string title = null) => FromMessage(message?.ToString(), title);

    public Task<ResultTuple> ToTask() => Task.FromResult(this);

    private static ResultTuple Make(string message, Exception exception, string title, string callerName)
    {
        var r = new ResultTuple
        {
            Ok = false,
            Message = message?.Trim(),
            Exception = exception,
            Title = title,
            Details = exception is null ? null : Helper.StackedExceptionDetails(exception),
        };
        Helper.DebugLog("Operation Failed. " + title, r.Message, callerName);
        return r;
    }

    /// <summary>A ResultTuple as a Result: success keeps its message; failure and cancellation become a failure with message and exception.</summary>
    public static implicit operator Result(ResultTuple result)
    {
        if (result is null) return Result.Failed;
        if (result.Ok) return result.Message is null ? Result.Successful : Result.Success(result.Message);
        return Result.Failure(result.Message, result.Exception);
    }

    /// <summary>A Result as a ResultTuple: success stays success (with its message), failure keeps message and exception.</summary>
    public static implicit operator ResultTuple(Result result)
    {
        if (result is null) return fail;
        if (result.IsSuccess) return result.Message is null ? success : new ResultTuple { Message = result.Message };
        return new ResultTuple
        {
            Ok = false,
            Message = result.Message ?? result.Exception?.Message,
            Exception = result.Exception,
            Details = result.Exception is null ? null : Helper.StackedExceptionDetails(result.Exception),
        };
    }
}
