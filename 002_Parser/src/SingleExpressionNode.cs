/*
 * A table or index option that holds one value (FILLFACTOR, the compression option).
 */
using Parser.Base;

internal sealed class SingleExpressionNode : AstNode
{
    public SingleExpressionNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(SingleExpressionNode);
}
