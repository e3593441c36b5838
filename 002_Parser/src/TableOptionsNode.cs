/*
 * Collects the options of a table definition as eleven optional single children, each of its own
 * node type, plus a TableOptionType value. Every setter stores its node and points that node's
 * parent at this one. AcceptChildren visits the children in declaration order, skipping any that
 * are null, before passing the visitor to the base class. The option type is a plain field, set
 * and read through its methods, and is not visited.
 */
using Parser.Base;
using Parser.TSQL.Sybase;

internal sealed class TableOptionsNode : AstNode
{
    [Child]
    internal MemoryTableOptionsClause Partition
    {
        get => partition;
        set
        {
            partition = value;
            value?.SetParentNode(this);
        }
    }
    
    private MemoryTableOptionsClause partition;

    [Child]
    internal DataCompressionNode Storage
    {
        get => storage;
        set
        {
            storage = value;
            value?.SetParentNode(this);
        }
    }
    
    private DataCompressionNode storage;

    [Child]
    internal SingleExpressionNode3 Index
    {
        get => index;
        set
        {
            index = value;
            value?.SetParentNode(this);
        }
    }
    
    private SingleExpressionNode3 index;

    [Child]
    internal SingleExpressionNode Compression
    {
        get => compression;
        set
        {
            compression = value;
            value?.SetParentNode(this);
        }
    }
    
    private SingleExpressionNode compression;

    /// <summary>
    /// Lock and Locking are separate children with different node types, AssignedIdentifierOption
    /// and ExpressionHolderNode, and are stored and visited independently.
    /// </summary>
    [Child]
    internal AssignedIdentifierOption Lock
    {
        get => lockOption;
        set
        {
            lockOption = value;
            value?.SetParentNode(this);
        }
    }
    
    private AssignedIdentifierOption lockOption;

    [Child]
    internal ExpressionHolderNode Locking
    {
        get => locking;
        set
        {
            locking = value;
            value?.SetParentNode(this);
        }
    }
    
    private ExpressionHolderNode locking;

    [Child]
    internal WrapperNode5 Sparse
    {
        get => sparse;
        set
        {
            sparse = value;
            value?.SetParentNode(this);
        }
    }
    
    private WrapperNode5 sparse;

    [Child]
    internal ItemListNode7 Identity
    {
        get => identity;
        set
        {
            identity = value;
            value?.SetParentNode(this);
        }
    }
    
    private ItemListNode7 identity;

    [Child]
    internal OnOffOptionsNode Filestream
    {
        get => filestream;
        set
        {
            filestream = value;
            value?.SetParentNode(this);
        }
    }
    
    private OnOffOptionsNode filestream;

    [Child]
    internal TemporalRetentionClause Encryption
    {
        get => encryption;
        set
        {
            encryption = value;
            value?.SetParentNode(this);
        }
    }
    
    private TemporalRetentionClause encryption;

    [Child]
    internal ItemListNode13 Replication
    {
        get => replication;
        set
        {
            replication = value;
            value?.SetParentNode(this);
        }
    }
    
    private ItemListNode13 replication;

    /// <summary>
    /// Set through SetTableOption and read through GetTableOption. Nothing in this node ties its
    /// value to which children are filled.
    /// </summary>
    private TableOptionType tableOption;

    public TableOptionsNode(TextRange range)
        : base(range)
    {
    }

    internal TableOptionType GetTableOption()
    {
        return tableOption;
    }

    internal void SetTableOption(TableOptionType value)
    {
        tableOption = value;
    }

    public override string NodeName => StringResolver.GetString(-322518832);

    /// <summary>
    /// This order is the order a visitor sees, Partition first and Replication last. A visitor
    /// collecting options gets them in this sequence, whatever order they were assigned in.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Partition != null)
            visitor.Visit(Partition);
        if (Storage != null)
            visitor.Visit(Storage);
        if (Index != null)
            visitor.Visit(Index);
        if (Compression != null)
            visitor.Visit(Compression);
        if (Lock != null)
            visitor.Visit(Lock);
        if (Locking != null)
            visitor.Visit(Locking);
        if (Sparse != null)
            visitor.Visit(Sparse);
        if (Identity != null)
            visitor.Visit(Identity);
        if (Filestream != null)
            visitor.Visit(Filestream);
        if (Encryption != null)
            visitor.Visit(Encryption);
        if (Replication != null)
            visitor.Visit(Replication);
        base.AcceptChildren(ref visitor);
    }
}
