/*
 * Holds the parts of an analytic window specification: an optional partition clause, an ordering
 * and a windowing frame. Each part is init-only and becomes a child of this node when assigned.
 * AcceptChildren visits the parts that are present in the order partition, order by, windowing,
 * then the base class's children, so an empty clause visits only the base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class AnalyticClause : AstNode
{
    public AnalyticClause(
        TextRange textRange) : base(textRange)
    {
    }

    [Child] public QueryPartitionClause? Partition
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public OrderByClause? OrderBy
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public WindowingClause? Windowing
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(AnalyticClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Partition != null)
        {
            visitor.Visit(Partition);
        }

        if (OrderBy != null)
        {
            visitor.Visit(OrderBy);
        }

        if (Windowing != null)
        {
            visitor.Visit(Windowing);
        }

        base.AcceptChildren(ref visitor);
    }
}
