/*
 * Exception that carries only a message, with no inner exception.
 */
namespace Parser.Base;

public class ParserException : Exception
{
    public ParserException(string message) : base(message)
    {
    }
}
