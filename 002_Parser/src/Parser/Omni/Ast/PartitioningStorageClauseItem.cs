/*
 * Node for one entry of a partitioning storage clause, with nine optional children: varray item,
 * index compression, in-memory clause, LOB partitioning storage, table compression, ILM,
 * tablespace, tablespace set and LOB segment name. Each child is init-only and parented to this
 * node on assignment. Nothing here enforces that only one child is set, so a single item may carry
 * several, and AcceptChildren visits whichever are present in a fixed order.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PartitioningStorageClauseItem.
/// </summary>
public class PartitioningStorageClauseItem : AstNode
{
    /// <inheritdoc />
    public PartitioningStorageClauseItem(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// VARRAY item
    /// </summary>
    [Child]
    public Identifier? VarrayItem
    {
        get => field;
        init
        {
            field = value;
            // Assigning null leaves the field null, and the null-conditional call then skips
            // parenting.
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// index_compression
    /// </summary>
    [Child]
    public IndexCompression? IndexCompression
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// inmemory_clause
    /// </summary>
    [Child]
    public InMemoryClause? InMemoryClause
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// lob_partitioning_storage
    /// </summary>
    [Child]
    public LobPartitioningStorage? LobPartitioningStorage
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// table_compression
    /// </summary>
    [Child]
    public TableCompression? TableCompression
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// ilm_clause
    /// </summary>
    [Child]
    public IlmClause? Ilm
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// TABLESPACE
    /// </summary>
    [Child]
    public Identifier? Tablespace
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// TABLESPACE SET
    /// </summary>
    [Child]
    public Identifier? TablespaceSet
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// LOB SEGNAME
    /// </summary>
    [Child]
    public Identifier? LobSegname
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PartitioningStorageClauseItem);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Children are visited in declaration order: VarrayItem, IndexCompression, InMemoryClause,
        // LobPartitioningStorage, TableCompression, then Ilm, Tablespace, TablespaceSet and
        // LobSegname. Visitors that build output in traversal order depend on this sequence.
        if (VarrayItem is not null) visitor.Visit(VarrayItem);
        if (IndexCompression is not null) visitor.Visit(IndexCompression);
        if (InMemoryClause is not null) visitor.Visit(InMemoryClause);
        if (LobPartitioningStorage is not null) visitor.Visit(LobPartitioningStorage);
        if (TableCompression is not null) visitor.Visit(TableCompression);

        // The three identifier children come after Ilm, so Tablespace, TablespaceSet and
        // LobSegname always reach the visitor last among this item's own children, before the base
        // traversal runs.
        if (Ilm is not null) visitor.Visit(Ilm);
        if (Tablespace is not null) visitor.Visit(Tablespace);
        if (TablespaceSet is not null) visitor.Visit(TablespaceSet);
        if (LobSegname is not null) visitor.Visit(LobSegname);

        base.AcceptChildren(ref visitor);
    }
}
