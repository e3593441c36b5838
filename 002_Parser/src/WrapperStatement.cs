/*
 * A named argument's value expression, held in Child.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Wraps a single expression child; setting it to a non-null value makes this statement its parent,
/// and AcceptChildren visits it, when present, before the base node.
/// </summary>
internal sealed class WrapperStatement : Statement
{
    private SqlExpression _child;

    public WrapperStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression Child
    {
        get => _child;
        set { _child = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(WrapperStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Child != null) visitor.Visit(Child);
        base.AcceptChildren(ref visitor);
    }
}
