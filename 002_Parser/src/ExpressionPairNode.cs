/*
 * NEXT VALUE FOR sequence [ OVER ( ORDER BY ... ) ]: the sequence name in First and the
 * OVER ordering in Second.
 */
using Parser.Base;

internal sealed class ExpressionPairNode : TypedNodeBase
{
    private FullyQualifiedNameNode _first;
    private SetClauseNode2 _second;

    public ExpressionPairNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal FullyQualifiedNameNode First
    {
        get => _first;
        set { _first = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SetClauseNode2 Second
    {
        get => _second;
        set { _second = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ExpressionPairNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null) visitor.Visit(First);
        if (Second != null) visitor.Visit(Second);
        base.AcceptChildren(ref visitor);
    }
}
