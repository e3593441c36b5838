/*
 * The condition list of the node in AstNodes.cs that holds it as Condition.
 */
using Parser.Base;

internal sealed class ExpressionList : AstNode
{
    public ExpressionList(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(ExpressionList);
}
