/*
 * Node for one physical properties item. It can hold external or heap table clauses, a cluster
 * name, deferred segment creation, compression, in-memory and ILM clauses, two segment attribute
 * clauses, a column list and two privately owned item lists. The public children are init-only and
 * parented on assignment. The item type and the two OwnedList fields are reached only through
 * internal methods, so code inside the assembly fills them after construction. AcceptChildren
 * walks the single children first, then the column list, then the index-organized table items and
 * the segment attribute items.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents index_org_table_clause, partitioning_bas, partitioning_index, ...
/// </summary>
public sealed class PhysicalPropertiesItem : AstNode
{
    /// <summary>
    /// Holds which kind of item this is. It is private and exposed only through GetItemType and
    /// SetItemType, keeps the enum's default value until SetItemType is called, and is never
    /// visited.
    /// </summary>
    private PhysicalPropertiesItemType _type;
    /// <summary>
    /// Created empty with the node and never reassigned because it is readonly, so callers add to
    /// the same list that traversal later walks.
    /// </summary>
    private readonly OwnedList<IndexOrgTableClauseItem> _indexOrgTableClauseItems;
    private readonly OwnedList<SegmentAttributesClauseItem> _segmentAttributesClauseItems;

    /// <inheritdoc />
    public PhysicalPropertiesItem(TextRange textRange)
        : base(textRange)
    {
        _indexOrgTableClauseItems = new(this);
        _segmentAttributesClauseItems = new(this);
    }

    internal PhysicalPropertiesItemType GetItemType() => _type;

    internal void SetItemType(PhysicalPropertiesItemType physicalPropertiesItemType) => _type = physicalPropertiesItemType;

    /// <summary>
    /// external_table_clause
    /// </summary>
    [Child]
    public ExternalTableClause? ExternalTableClause
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// heap_org_table_clause
    /// </summary>
    [Child]
    public HeapOrgTableClause? HeapOrgTableClause
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// cluster_name('(' cluster_column_list ')') <br/>
    /// cluster_name
    /// </summary>
    [Child]
    public Identifier? Cluster
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// DEFERRED SEGMENT CREATION
    /// </summary>
    [Child]
    public DeferredSegmentCreation? DeferredSegmentCreation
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
    /// inmemory_table_clause
    /// </summary>
    [Child]
    public InMemoryTableClause? InMemoryTableClause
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
    public IlmClause? IlmClause
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Segment attributes clause
    /// </summary>
    [Child]
    public SegmentAttributesClause? SegmentAttributesClause
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Heap segment attributes clause
    /// </summary>
    [Child]
    public SegmentAttributesClause? HeapSegmentAttributesClause
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// '(' column_name [, column_name]... ')'
    /// </summary>
    [Child]
    public OwnedList<Identifier> Columns
    {
        // Columns has no initializer, so it stays null unless an object initializer sets it; null
        // elements are skipped when parenting.
        get => field;
        init
        {
            field = value;
            if (value is not null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    internal OwnedList<IndexOrgTableClauseItem> GetIndexOrgTableClauseItems() => _indexOrgTableClauseItems;

    internal OwnedList<SegmentAttributesClauseItem> GetSegmentAttributesClauseItems() => _segmentAttributesClauseItems;

    /// <inheritdoc />
    public override string NodeName => nameof(PhysicalPropertiesItem);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ExternalTableClause is not null) visitor.Visit(ExternalTableClause);
        if (HeapOrgTableClause is not null) visitor.Visit(HeapOrgTableClause);
        if (Cluster is not null) visitor.Visit(Cluster);
        if (DeferredSegmentCreation is not null) visitor.Visit(DeferredSegmentCreation);
        if (TableCompression is not null) visitor.Visit(TableCompression);
        if (InMemoryTableClause is not null) visitor.Visit(InMemoryTableClause);
        if (IlmClause is not null) visitor.Visit(IlmClause);
        if (SegmentAttributesClause is not null) visitor.Visit(SegmentAttributesClause);
        // SegmentAttributesClause is visited before HeapSegmentAttributesClause. Both share a
        // type, so a visitor that must tell them apart can rely on this fixed order.
        if (HeapSegmentAttributesClause is not null) visitor.Visit(HeapSegmentAttributesClause);

        // The column list is visited after all single-node children, in list order.
        if (Columns is not null)
        {
            foreach (var child in Columns)
                if (child is not null)
                    visitor.Visit(child);
        }

        // The two private lists come last, index-organized table items before segment attribute
        // items. Their elements reach the lists only through the internal getters, since the
        // fields themselves are private.
        if (GetIndexOrgTableClauseItems() is not null)
        {
            foreach (var child in GetIndexOrgTableClauseItems())
                if (child is not null)
                    visitor.Visit(child);
        }

        if (GetSegmentAttributesClauseItems() is not null)
        {
            foreach (var child in GetSegmentAttributesClauseItems())
                if (child is not null)
                    visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
