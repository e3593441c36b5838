/*
 * Leaf tree node with only a text range and a resolved display name.
 */
using Parser.Base;
internal sealed class PlainAstNode : AstNode
{
    public PlainAstNode(TextRange range) : base(range)
    {
    }
    public override string NodeName => StringResolver.GetString(-322555403);
}
