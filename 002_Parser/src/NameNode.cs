/*
 * A name option of a statement (the Options child of the Sybase statement node that holds it).
 */
using Parser.Base;

internal sealed class NameNode : AstNode
{
    public NameNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(NameNode);
}
