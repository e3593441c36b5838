/*
 * Holds the items of a GROUPING SETS clause. Each item is linked to this clause on init and
 * visited in list order before the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// GROUPING SETS clause.
/// </summary>
public sealed class GroupingSetsClause : AstNode
{
    /// <summary>
    /// The backing array starts empty, so Items returns an empty array rather than null when it is
    /// never set.
    /// </summary>
    private readonly GroupingSetsClauseItem[] _items = [];
    
    public GroupingSetsClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public GroupingSetsClauseItem[] Items
    {
        get => _items;
        init
        {
            _items = value;
            
            // An explicit null passed to init is stored and links nothing; traversal then visits
            // only the base children.
            if (value is not null)
            {
                foreach (var item in value)
                    item?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(GroupingSetsClause);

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
