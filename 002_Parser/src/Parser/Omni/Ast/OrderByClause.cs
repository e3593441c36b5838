/*
 * An ORDER BY clause of the neutral tree: the ordered items, then the optional OFFSET and FETCH expressions.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OrderByClause(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Null entries in the array get no parent and are skipped when visiting; a null array simply
    /// means no items.
    /// </summary>
    [Child] public DescendableExpression[]? Items { get; init { field = value; if (value != null) foreach (var item in value) item?.SetParentNode(this); } }

    /// <summary>
    /// Offset and Fetch are separate and either may be null, so a consumer can't assume FETCH
    /// implies OFFSET from this node alone.
    /// </summary>
    [Child] public Expression? Offset { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Expression? Fetch { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(OrderByClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Items are visited in array order, then Offset, then Fetch, which is the order the parts
        // are written in the clause.
        if (Items is not null)
            foreach (var item in Items)
                if (item is not null)
                    visitor.Visit(item);
        if (Offset is not null)
            visitor.Visit(Offset);
        if (Fetch is not null)
            visitor.Visit(Fetch);

        base.AcceptChildren(ref visitor);
    }
}
