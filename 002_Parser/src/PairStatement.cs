/*
 * A statement node with two name slots, Left and Right, each made a child of this node on
 * assignment. AcceptChildren visits Left before Right, skipping empty slots, then the base
 * Statement. The class is not sealed, so subclasses inherit this visit order unless they override
 * it.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal class PairStatement : Statement
{
    private SimpleName _left;
    private SimpleName _right;

    public PairStatement(TextRange range) : base(range)
    {
    }

    [Child()]
    internal SimpleName Left
    {
        get => _left;
        set
        {
            _left = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal SimpleName Right
    {
        get => _right;
        set
        {
            _right = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    public override string NodeName
        => StringResolver.GetString(-322514562);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
        {
            visitor.Visit(Left);
        }

        if (Right != null)
        {
            visitor.Visit(Right);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
