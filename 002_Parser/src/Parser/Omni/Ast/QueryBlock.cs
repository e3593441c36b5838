/*
 * One SELECT query block: DISTINCT and TOP, the select list, INTO, FROM, WHERE, GROUP BY, HAVING,
 * QUALIFY and WINDOW clauses, and a hierarchical (CONNECT BY) clause.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Represents one SELECT query block. Distinct is a flag, and each clause is an optional child node
/// whose accessor makes this node the parent of the assigned value. AcceptChildren visits the
/// non-null clauses in SELECT clause order: TOP, select list, INTO, FROM, WHERE, GROUP BY, HAVING,
/// QUALIFY, WINDOW, then the hierarchical clause.
/// </summary>
public sealed class QueryBlock(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Distinct is a plain flag and is not a child, so visitors never see it.
    /// </summary>
    public bool Distinct { get; set; }

    /// <summary>
    /// Most clause properties use set accessors, so a later assignment replaces the clause and
    /// makes this node the new value's parent.
    /// </summary>
    [Child] public Top? Top { get; set { field = value; value?.SetParentNode(this); } }

    [Child] public SelectList? SelectList { get; set { field = value; value?.SetParentNode(this); } }

    [Child] public IntoClause? Into { get; set { field = value; value?.SetParentNode(this); } }

    [Child] public FromClause? From { get; set { field = value; value?.SetParentNode(this); } }

    [Child] public WhereClause? Where { get; set { field = value; value?.SetParentNode(this); } }

    [Child] public GroupByClause? GroupBy { get; set { field = value; value?.SetParentNode(this); } }

    [Child] public HavingClause? Having { get; set { field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// QUALIFY is stored as a bare Expression rather than as a clause node, so a visitor reaches
    /// the condition directly.
    /// </summary>
    [Child] public Expression? Qualify { get; set { field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// Window is the only clause with an init accessor, so it can be assigned only during object
    /// initialization, while the other clauses can be set at any time.
    /// </summary>
    [Child] public WindowClause? Window { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public HierarchicalQueryClause? HierarchicalQueryClause { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(QueryBlock);

    /// <summary>
    /// The visit order follows the written order of the clauses, with the hierarchical clause last,
    /// and the base AcceptChildren is called after all of them.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Top is not null)
            visitor.Visit(Top);
        if (SelectList is not null)
            visitor.Visit(SelectList);
        if (Into is not null)
            visitor.Visit(Into);
        if (From is not null)
            visitor.Visit(From);
        if (Where is not null)
            visitor.Visit(Where);
        if (GroupBy is not null)
            visitor.Visit(GroupBy);
        if (Having is not null)
            visitor.Visit(Having);
        if (Qualify is not null)
            visitor.Visit(Qualify);
        if (Window is not null)
            visitor.Visit(Window);
        if (HierarchicalQueryClause is not null)
            visitor.Visit(HierarchicalQueryClause);

        base.AcceptChildren(ref visitor);
    }
}
