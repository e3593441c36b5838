/*
 * Node wrapping a single OrderByClause. The clause is attached to this node as parent on init and
 * visited, when present, before the base node's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class WithinGroupClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public OrderByClause OrderBy { get=>field; init{field = value; value?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(WithinGroupClause).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (OrderBy is not null)
            visitor.Visit(OrderBy);

        base.AcceptChildren(ref visitor);
    }
}
