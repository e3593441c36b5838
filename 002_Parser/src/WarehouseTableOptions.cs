/*
 * Node holding a table option kind and four optional child clauses, exposed as Storage, Partition,
 * Distribution and Index. Each setter records this node as parent of a non-null value. The option
 * kind is a plain value that is not visited. AcceptChildren visits the four slots in property
 * order, skipping any that are unset, then calls the base.
 */
using Parser.Base;
using Parser.TSQL.FabricWarehouse;

internal sealed class WarehouseTableOptions : AstNode
{
    /// <summary>
    /// Holds whatever SetTableOptionType last stored; until then it holds the enum default.
    /// </summary>
    private TableOptionType myTableOptionType;
    private ClusteringOptionsNode myStorage;
    private DistributionNode2 myPartition;
    private PartitionRangeNode2 myDistribution;
    private PlaceholderNode2 myIndex;

    public WarehouseTableOptions(TextRange textRange) : base(textRange)
    {
    }

    internal TableOptionType GetTableOptionType() => myTableOptionType;

    internal void SetTableOptionType(TableOptionType value) => myTableOptionType = value;

    [Child] internal ClusteringOptionsNode Storage
    {
        get => myStorage;
        set
        {
            myStorage = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal DistributionNode2 Partition
    {
        get => myPartition;
        set
        {
            myPartition = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal PartitionRangeNode2 Distribution
    {
        get => myDistribution;
        set
        {
            myDistribution = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal PlaceholderNode2 Index
    {
        get => myIndex;
        set
        {
            myIndex = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Unlike the other nodes shown, the name here is a literal string rather than a StringResolver
    /// lookup.
    /// </summary>
    public override string NodeName => "Data warehouse CREATE TABLE statement";

    public override void AcceptChildren<Visitor>(ref Visitor visitor)
    {
        {
            var child = Storage;
            if (child is not null) visitor.Visit(child);
        }

        {
            var child = Partition;
            if (child is not null) visitor.Visit(child);
        }

        {
            var child = Distribution;
            if (child is not null) visitor.Visit(child);
        }

        {
            var child = Index;
            if (child is not null) visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
} // class WarehouseTableOptions
