/*
 * The OUTPUT clause of a data-modifying statement: the output items and the optional INTO table or variable.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OutputClause(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// A null array or null entries are tolerated: neither gets linked, and AcceptChildren skips
    /// them.
    /// </summary>
    [Child] public SelectListItem[]? Items { get; init { field = value; if (value != null) foreach (var item in value) item?.SetParentNode(this); } }

    /// <summary>
    /// IntoTable and IntoVar are independent slots; when both are set, the visitor sees the table
    /// before the variable, after all the items.
    /// </summary>
    [Child] public FullName? IntoTable { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Identifier? IntoVar { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(OutputClause);

    /// <summary>
    /// Order matters to walkers such as WalkChildrenWithLevel: items first in array order, then the
    /// INTO target.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items is not null)
            foreach (var item in Items)
                if (item is not null)
                    visitor.Visit(item);
        if (IntoTable is not null)
            visitor.Visit(IntoTable);
        if (IntoVar is not null)
            visitor.Visit(IntoVar);

        base.AcceptChildren(ref visitor);
    }
}
