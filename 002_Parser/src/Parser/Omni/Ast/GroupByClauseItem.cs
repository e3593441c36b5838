/*
 * Holds one GROUP BY item, which may carry an expression, a ROLLUP/CUBE clause or a GROUPING SETS
 * clause, each linked back to this item when set. AcceptChildren visits whichever are present in
 * that fixed order, then the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Single item in the list of the GROUP BY clause.
/// </summary>
public sealed class GroupByClauseItem : AstNode
{
    public GroupByClauseItem(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression? Expression
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public RollupCubeClause? RollupCube
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public GroupingSetsClause? Grouping
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Type is plain data: it is not marked as a child, and AcceptChildren never visits it.
    /// </summary>
    public GroupByClauseItemType Type { get; init; }

    public override string NodeName => nameof(GroupByClauseItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null) visitor.Visit(Expression);
        if (RollupCube is not null) visitor.Visit(RollupCube);
        if (Grouping is not null) visitor.Visit(Grouping);

        base.AcceptChildren(ref visitor);
    }
}
