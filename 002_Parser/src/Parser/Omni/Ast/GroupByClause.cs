/*
 * Represents a GROUP BY clause as a list of items. Setting Items links each item back to this
 * clause, and AcceptChildren walks the items in list order before the base class's children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// GROUP BY until MODEL, WINDOW or ORDER BY.
/// </summary>
public sealed class GroupByClause : AstNode
{
    public GroupByClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public GroupByClauseItem[]? Items
    {
        get;
        init
        {
            field = value;
            
            // A null list is stored as is and links nothing; null entries inside a list are
            // skipped both here and during traversal.
            if (value is not null)
            {
                foreach (var item in value)
                    item?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(GroupByClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items is not null)
        {
            foreach (var node in Items)
            {
                if (node is not null) visitor.Visit(node);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
