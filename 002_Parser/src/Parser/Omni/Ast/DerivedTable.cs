/*
 * Represents a derived table built from a Subquery or ValuesClause child plus an optional alias,
 * each parented to this node when assigned. AcceptChildren visits Subquery, Values, then Alias,
 * skipping whichever is null, and finishes with the base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Represents a derived table in the FROM clause
/// see https://learn.microsoft.com/en-us/sql/t-sql/queries/from-transact-sql?view=sql-server-ver17#derived-table
/// </summary>
public sealed class DerivedTable : AstNode
{
    public DerivedTable(TextRange textRange) 
        : base(textRange)
    {
    }

    [Child]
    public Subquery? Subquery 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public ValuesClause? Values 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The kind of derived table is kept as a plain enum value, not a child, so visitors never see
    /// it and it has no parent link.
    /// </summary>
    public DerivedTableType Type
    {
        get;
        init;
    }

    [Child]
    public Alias? Alias 
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => "DERIVED TABLE";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Subquery != null) visitor.Visit(Subquery);
        if (Values != null) visitor.Visit(Values);
        if (Alias != null) visitor.Visit(Alias);
        base.AcceptChildren(ref visitor);
    }
}
