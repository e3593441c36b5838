/*
 * A leaf node with no children that only supplies its node name.
 */
using Parser.Base;

internal sealed class Marker(TextRange range) : AstNode(range)
{
    public override string NodeName => StringResolver.GetString(-322556977);
}
