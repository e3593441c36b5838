/*
 * Represents a range partition-set clause as a tree node. It has one list column, an optional
 * subpartition template, an array of partition-set descriptors and three identifier arrays for
 * hash, range-set and subpartition columns. Every child, single or inside an array, gets this node
 * as its parent during initialization. AcceptChildren visits the two single children, then the
 * descriptors, then the three column arrays in that fixed order, and finally calls the base class.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>RANGE ( column_list ) STORE IN ( ts_list ) PARTITIONS PARTITIONSET p_name VALUES (...) ...</c>
/// </summary>
public sealed class RangePartitionsetClause(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// This is a single identifier, unlike the three column arrays below it.
    /// </summary>
    [Child]
    public Identifier? ListColumn
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public SubpartitionTemplate? SubpartitionTemplate
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public RangePartitionsetDesc[]? PartitionsetDescriptors
    {
        get;
        init
        {
            // Each non-null descriptor gets this node as its parent. A null array leaves the
            // property null and links nothing.
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier[]? HashColumns
    {
        get;
        init
        {
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier[]? RangeSetColumns
    {
        get;
        init
        {
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier[]? SubPartitionColumns
    {
        get;
        init
        {
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(RangePartitionsetClause);

    /// <summary>
    /// A visitor sees the descriptors before any of the column arrays. For example, HashColumns
    /// [h1] and RangeSetColumns [r1, r2] are visited as descriptors…, h1, r1, r2, after ListColumn
    /// and SubpartitionTemplate.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ListColumn != null) visitor.Visit(ListColumn);
        if (SubpartitionTemplate != null) visitor.Visit(SubpartitionTemplate);
        if (PartitionsetDescriptors is not null)
            foreach (var c in PartitionsetDescriptors)
                if (c is not null)
                    visitor.Visit(c);
        if (HashColumns is not null)
            foreach (var c in HashColumns)
                if (c is not null)
                    visitor.Visit(c);
        if (RangeSetColumns is not null)
            foreach (var c in RangeSetColumns)
                if (c is not null)
                    visitor.Visit(c);
        if (SubPartitionColumns is not null)
            foreach (var c in SubPartitionColumns)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
