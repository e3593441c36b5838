/*
 * Wraps a single expression as the operand of a negation. The operand is set once, linked to this
 * node and visited before any children the base class visits.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class NotExpression : Expression
{
    private Expression expression;

    public NotExpression(TextRange textRange) : base(textRange) { }

    [Child]
    public Expression Expression
    {
        get => expression;
        init
        {
            expression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(NotExpression);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
            visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}
