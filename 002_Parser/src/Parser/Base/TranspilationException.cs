/*
 * Raised when a script can't be parsed or translated; the message describes the failure.
 */
namespace Parser.Base;

public class TranspilationException : Exception
{
    public TranspilationException(string message) : base(message)
    {
    }
}
