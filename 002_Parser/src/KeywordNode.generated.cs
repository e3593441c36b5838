/*
 * A leaf node with no children or data beyond its text range.
 */
using Parser.Base;

internal sealed class KeywordNode : AstNode
{
    public KeywordNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => StringResolver.GetString(-322488292);
}
