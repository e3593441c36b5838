/*
 * A DBCC FREE... clause that keeps nothing but its range.
 */
using Parser.Base;

internal sealed class EmptyNode5 : AstNode
{
    public EmptyNode5(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(EmptyNode5);
}
