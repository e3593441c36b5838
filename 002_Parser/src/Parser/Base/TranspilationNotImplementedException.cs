/*
 * Raised when a construct has no translation yet.
 */
namespace Parser.Base;

public class TranspilationNotImplementedException : TranspilationException
{
    public TranspilationNotImplementedException() : base("Not implemented.")
    {
    }

    public TranspilationNotImplementedException(string message) : base(message)
    {
    }
}
