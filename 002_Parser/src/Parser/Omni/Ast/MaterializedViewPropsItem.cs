/*
 * One entry of materialized view properties, tagged by a MaterializedViewPropsItemType and holding
 * up to four optional clause children that are linked to it on assignment.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class MaterializedViewPropsItem(TextRange textRange) : AstNode(textRange)
{
    [Child] public BuildClause BuildClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public ColumnProperties ColumnProperties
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

    [Child] public TablePartitioningClauses TablePartitioningClauses
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Type is plain data and is never passed to the visitor.
    /// </summary>
    public MaterializedViewPropsItemType Type { get; init; }

    public override string NodeName => NodeNameProvider.GetString(-322540298);

    /// <summary>
    /// Visits BuildClause, ColumnProperties, ParallelClause and TablePartitioningClauses in that
    /// order. MaterializedViewProps visits the same four kinds in a different order, so code that
    /// depends on visit order must allow for both.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (BuildClause != null) visitor.Visit(BuildClause);
        if (ColumnProperties != null) visitor.Visit(ColumnProperties);
        if (ParallelClause != null) visitor.Visit(ParallelClause);
        if (TablePartitioningClauses != null) visitor.Visit(TablePartitioningClauses);
        base.AcceptChildren(ref visitor);
    }
}
