/*
 * Wraps a single optional quoted string literal, parents it on assignment, and visits it before
 * the base walk when it is set.
 */
using Parser.Base;

internal sealed class WrapperNode11 : AstNode
{
    private QuotedStringLiteral? _child;

    public WrapperNode11(TextRange range) : base(range)
    {
    }

    [Child]
    internal QuotedStringLiteral? Child
    {
        get => _child;
        set { _child = value; value?.SetParentNode(this); }
    }


    public override string NodeName => "Semantic Execute Option Node";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Child != null)
        {
            visitor.Visit(Child);
        }

        base.AcceptChildren(ref visitor);
    }
}
