/*
 * Holds two optional SQL expressions as children of one node. Each setter makes this node the
 * parent of the new value. AcceptChildren visits First before Second, skipping a missing one, then
 * the base children.
 */
using Parser.Base;

internal sealed class PairNode9(TextRange range) : AstNode(range)
{
    private SqlExpression first;
    private SqlExpression second;

    [Child]
    internal SqlExpression First {
        get {
            return first;
        }
        set {
            first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Second {
        get {
            return second;
        }
        set {
            second = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => StringResolver.GetString(-322557154);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First is not null) {
            visitor.Visit(First);
        }

        if (Second is not null) {
            visitor.Visit(Second);
        }
        base.AcceptChildren(ref visitor);
    }
}
