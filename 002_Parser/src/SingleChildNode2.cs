/*
 * One option of a table's CHANGE_TRACKING / data retention setting: the retention period number,
 * when the option has one, is the Child (the parsers set it).
 */
using Parser.Base;

internal sealed class SingleChildNode2 : AstNode
{
    private NumericLiteral _child;

    public SingleChildNode2(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal NumericLiteral Child
    {
        get => _child;
        set { _child = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(SingleChildNode2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Child != null)
            visitor.Visit(Child);
        base.AcceptChildren(ref visitor);
    }
}
