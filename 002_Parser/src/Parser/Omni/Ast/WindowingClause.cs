/*
 * Node for a windowing clause with three optional bound expressions and five enum values giving
 * the clause, window, between-from, between-to and exclude kinds. Each expression is attached to
 * this node as parent on init. The enums are plain values and are never visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class WindowingClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public Expression ExpressionPreceeding { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public Expression ExpressionBetweenTo { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public Expression ExpressionBetweenFrom { get=>field; init{field = value; value?.SetParentNode(this);} }
    public WindowingClauseType Type { get;init; }
    public WindowingClauseWindowType WindowType { get;init; }
    public WindowingClauseFromType BetweenFromType { get;init; }
    public WindowingClauseToType BetweenToType { get;init; }
    public WindowingClauseExcludeType ExcludeType { get;init; }
    public override string NodeName { get; } = nameof(WindowingClause).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ExpressionPreceeding is not null)
            visitor.Visit(ExpressionPreceeding);

        // The between-to expression is visited before the between-from one, following declaration
        // order.
        if (ExpressionBetweenTo is not null)
            visitor.Visit(ExpressionBetweenTo);

        if (ExpressionBetweenFrom is not null)
            visitor.Visit(ExpressionBetweenFrom);

        base.AcceptChildren(ref visitor);
    }
}
