/*
 * Carries only a text range and a resolved NodeName, with no children of its own to visit.
 */
using Parser.Base;

internal sealed class NoOpNode : AstNode
{
    public NoOpNode(TextRange range) : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322558959);
}
