/*
 * Represents one grouping set as an array of column wrappers. Each non-null wrapper is linked to
 * this item on init and visited in list order, so a traversal runs clause, item, wrapper,
 * expression.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Item in the list of GROUPING SETS clause.
/// </summary>
public sealed class GroupingSetsClauseItem : AstNode
{
    public GroupingSetsClauseItem(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public GroupingSetsClauseColumnsItem[]? GroupingColumns
    {
        get;
        init
        {
            field = value;
            if (value is not null)
            {
                foreach (var item in value)
                    item?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(GroupingSetsClauseItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // When GroupingColumns was never set, traversal goes straight to the base children.
        if (GroupingColumns is not null)
        {
            foreach (var node in GroupingColumns)
            {
                if (node is not null) visitor.Visit(node);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
