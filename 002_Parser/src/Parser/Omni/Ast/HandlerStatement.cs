/*
 * Names the exception-handling branch node; everything else, including traversal, comes from
 * Statement.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Error handling branch (exception-block) of an anonymous block.
/// </summary>
public sealed class HandlerStatement : Statement
{
    public HandlerStatement(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => nameof(HandlerStatement);
}
