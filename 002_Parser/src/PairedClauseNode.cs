/*
 * The argument of a rowset function (RowsetFunctionNode.Argument).
 */
using Parser.Base;

internal sealed class PairedClauseNode : AstNode
{
    public PairedClauseNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(PairedClauseNode);
}
