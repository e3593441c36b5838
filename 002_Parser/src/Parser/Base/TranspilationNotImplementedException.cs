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

    /// <summary>
    /// The callers pass a null detail; a given one is appended to the message.
    /// </summary>
    public TranspilationNotImplementedException(string message, string detail)
        : base(detail is null ? message : $"{message} {detail}")
    {
    }

    /// <summary>
    /// For a node the translation has no rule for: the message names the node and where it starts.
    /// </summary>
    public TranspilationNotImplementedException(string nodeName, TextRange textRange, string reason)
        : base($"{reason}: {nodeName} at offset {textRange.Offset}.")
    {
    }
}
