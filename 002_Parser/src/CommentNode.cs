/*
 * A leaf node with no children; it only supplies its node name.
 */
using Parser.Base;

internal sealed class CommentNode(TextRange range) : AstNode(range)
{
    public override string NodeName => StringResolver.GetString(-322518344);
}
