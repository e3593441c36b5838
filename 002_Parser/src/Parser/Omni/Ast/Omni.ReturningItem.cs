/*
 * Wraps a single returned expression. It parents the expression on assignment and visits it only
 * when it is not null.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class ReturningItem(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public Expression? Expression
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ReturningItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null) visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}
