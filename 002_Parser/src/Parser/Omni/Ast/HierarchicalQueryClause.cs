/*
 * Carries the CONNECT BY and START WITH conditions of a hierarchical query, each linked back to
 * this node when set. AcceptChildren always visits the connect condition before the start
 * condition, whatever their order in the source text.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Common ancestor for START WITH and CONNECT BY.
/// </summary>
public class HierarchicalQueryClause : Expression
{
    public HierarchicalQueryClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression? ConnectExpr
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression? StartExpr
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    /// <summary>
    /// Both flags are plain data; they are neither linked nor visited.
    /// </summary>
    public bool Nocycle { get; init; }
    public bool Connect { get; init; }

    public override string NodeName => nameof(HierarchicalQueryClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ConnectExpr is not null) visitor.Visit(ConnectExpr);
        if (StartExpr is not null) visitor.Visit(StartExpr);

        base.AcceptChildren(ref visitor);
    }
}
