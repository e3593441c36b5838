/*
 * Represents a BETWEEN test: the tested expression, a lower bound, an upper bound and a Negated
 * flag for the NOT form. AcceptChildren visits the tested value, the left bound and the right
 * bound, then the base class's children. Negated is not visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class BetweenExpression : Expression
{
    private bool _negated;

    public BetweenExpression(
        TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// These use set rather than init, so they can be replaced after construction. Each assignment
    /// makes this node the new value's parent.
    /// </summary>
    [Child] public Expression Expression
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Expression LeftExpression
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Expression RightExpression
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public bool Negated
    {
        get => _negated;
        set => _negated = value;
    }

    public override string NodeName => nameof(BetweenExpression);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }

        if (LeftExpression != null)
        {
            visitor.Visit(LeftExpression);
        }

        if (RightExpression != null)
        {
            visitor.Visit(RightExpression);
        }

        base.AcceptChildren(ref visitor);
    }
}
