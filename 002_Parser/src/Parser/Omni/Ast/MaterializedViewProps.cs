/*
 * Collects materialized view properties: column properties, table partitioning, parallel and build
 * clauses as single optional children, plus a list of MaterializedViewPropsItem nodes. Each child
 * is linked to this node when assigned, and AcceptChildren hands them to a visitor in a fixed
 * order.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class MaterializedViewProps(TextRange textRange) : AstNode(textRange)
{
    [Child] public ColumnProperties ColumnProperties
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public TablePartitioningClauses TablePartitioningClauses
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public ParallelClause ParallelClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public BuildClause BuildClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Each item can itself hold the same four clause kinds as the single properties above,
    /// alongside its own type value.
    /// </summary>
    [Child] public MaterializedViewPropsItem[] Items
    {
        get;
        init
        {
            field = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322540334);

    /// <summary>
    /// The order is ColumnProperties, TablePartitioningClauses, ParallelClause, BuildClause, then
    /// the items in array order. Any null single child or null item is skipped, and the base walk
    /// comes last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ColumnProperties != null)
            visitor.Visit(ColumnProperties);
        if (TablePartitioningClauses != null)
            visitor.Visit(TablePartitioningClauses);
        if (ParallelClause != null)
            visitor.Visit(ParallelClause);
        if (BuildClause != null)
            visitor.Visit(BuildClause);

        if (Items != null)
            foreach (var c in Items)
                if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}
