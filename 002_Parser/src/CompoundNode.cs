/*
 * A rowset table source (OPENROWSET and its kin): the OptionClause of the node that holds it.
 */
using Parser.Base;

internal sealed class CompoundNode : AstNode
{
    public CompoundNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(CompoundNode);
}
