/*
 * Text of an exception that is safe to hand on to a message or a log: never null, the messages of
 * the exception and its inner exceptions one after the other.
 */
namespace Util.Extensions;

public static class ExceptionExtensions
{
    /// <summary>
    /// The messages of the exception and its inner exceptions ("outer -> inner"); "" for null.
    /// </summary>
    public static string Safe(this Exception? exception)
        => exception == null ? string.Empty : Helper.StackedExceptionMessages(exception);
}
