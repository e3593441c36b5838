/*
 * The other half of Result: the failure made from an exception (used by Result.Failure(Exception)),
 * and Result<T>, a Result that carries a value on success.
 */
using System.Runtime.CompilerServices;

namespace Util;

public partial record Result
{
    /// <summary>Failed result from an exception: its message is the exception's message.</summary>
    protected Result(Exception exception, [CallerMemberName] string callerName = null)
        : this(exception?.Message, exception, callerName)
    {
    }
}

/// <summary>A Result that carries a value when it succeeds.</summary>
public record Result<T> : Result
{
    private Result(T value) => Value = value;

    private Result(string message, Exception exception, string callerName) : base(message, exception, callerName)
    {
    }

    /// <summary>The value of a success; default on failure.</summary>
    public T Value { get; }

    public static Result<T> Success(T value) => new(value);

    public static new Result<T> Failure(Exception exception, [CallerMemberName] string callerName = null)
        => new(exception?.Message, exception, callerName);

    public static new Result<T> Failure(string message, [CallerMemberName] string callerName = null)
        => new(message, null, callerName);

    public static new Result<T> Failure(string message, Exception exception, [CallerMemberName] string callerName = null)
        => new(message, exception, callerName);
}
