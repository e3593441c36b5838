/*
 * Keeps the list of hierarchy aliases named in a SELECT statement's HIERARCHIES clause. Setting
 * Aliases links each non-null FullName back to this clause, and AcceptChildren visits them in list
 * order, then the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// HIERARCHIES clause of the SELECT statement.
/// </summary>
/// <remarks>
/// https://docs.oracle.com/en/database/oracle/oracle-database/23/dwhsg/optimize-dw-operations-11-select-statement.html#GUID-A74AE11A-7235-40DF-9E37-54F244637494
/// </remarks>
public sealed class HierarchiesClause : AstNode
{
    public HierarchiesClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public FullName[]? Aliases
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

    public override string NodeName => nameof(HierarchiesClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // With no alias list set, traversal skips straight to the base children; null entries in
        // the list are skipped without error.
        if (Aliases is not null)
        {
            foreach (var node in Aliases)
            {
                if (node is not null) visitor.Visit(node);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
