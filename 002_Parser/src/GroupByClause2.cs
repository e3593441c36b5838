/*
 * Holds a parsed grouping clause as a tree node, with plain values for the clause kind, the all
 * flag and the with option, plus child nodes for the grouping items and an option list. Only the
 * child nodes are visited: the option list first, then each item in order, then the base class's
 * children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class GroupByClause2 : AstNode
{
    private GroupByClauseType _clauseType;
    private bool _all;
    private GroupByWith _withOption;

    private OwnedList<GroupByItem>? _items;
    private OptionListNode? _havingClause;

    public GroupByClause2(TextRange range)
        : base(range)
    {
    }

    internal GroupByClauseType GetClauseType() => _clauseType;

    internal void SetClauseType(GroupByClauseType groupByClauseType) => _clauseType = groupByClauseType;

    internal bool GetAll() => _all;

    internal void SetAll(bool all) => _all = all;

    internal GroupByWith GetWithOption() => _withOption;

    internal void SetWithOption(GroupByWith groupByWith) => _withOption = groupByWith;

    [Child]
    internal OptionListNode? HavingClause
    {
        get => _havingClause;
        set
        {
            _havingClause = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Created on first read and owned by this node, so traversal allocates an empty list for a
    /// clause with no items.
    /// </summary>
    [Child]
    internal OwnedList<GroupByItem> Items => _items ??= new(this);


    /// <inheritdoc/>
    public override string NodeName => "GroupByClause";

    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.HavingClause is not null)
            visitor.Visit(this.HavingClause);
        if (this.Items is not null)
            foreach (var nd in this.Items)
            {
                if (nd is not null)
                    visitor.Visit(nd);
            }
        base.AcceptChildren(ref visitor);
    }

}
