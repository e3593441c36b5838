/*
 * A leaf node carrying only its text range, with no children.
 */
using Parser.Base;

internal sealed class PunctuationNode : AstNode
{
    public PunctuationNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => StringResolver.GetString(-322550638);
}
