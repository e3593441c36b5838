/*
 * Describes hash partitioning by a partition count, with optional compression settings and two
 * tablespace lists. Every child, single or in an array, is linked back to this node when set.
 * AcceptChildren visits the count, the table compression and the index compression, then each
 * non-null tablespace and overflow tablespace in list order, and finally the base class's
 * children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// PARTITIONS HASH partitions
/// </summary>
public class HashPartitionsByQuantity : Subclause
{
    public HashPartitionsByQuantity(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// Number of partitions.
    /// </summary>
    [Child]
    public IntegerLiteral? Quantity
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public TableCompression? TableCompression
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public IndexCompression? IndexCompression
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Either list may be null, in which case traversal skips it; null entries within a list are
    /// skipped too.
    /// </summary>
    [Child]
    public Identifier[]? Tablespaces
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

    [Child]
    public Identifier[]? OverflowTablespaces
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

    public override string NodeName => nameof(HashPartitionsByQuantity);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Quantity is not null) visitor.Visit(Quantity);
        if (TableCompression is not null) visitor.Visit(TableCompression);
        if (IndexCompression is not null) visitor.Visit(IndexCompression);

        if (Tablespaces is not null)
        {
            foreach (var node in Tablespaces)
            {
                if (node is not null) visitor.Visit(node);
            }
        }

        // Overflow tablespaces are always visited after all regular tablespaces and are never
        // interleaved with them.
        if (OverflowTablespaces is not null)
        {
            foreach (var node in OverflowTablespaces)
            {
                if (node is not null) visitor.Visit(node);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
