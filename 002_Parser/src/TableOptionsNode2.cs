/*
 * One Synapse table option of a CREATE TABLE ... WITH list. The kind, set by SetTableOptionType,
 * says which slot holds it: First a clustering option (CLUSTERED ... | HEAP), Second a
 * DISTRIBUTION option, Third a PARTITION option, Fourth the LOCATION name. Each setter parents
 * its child to this node, and traversal visits the slots that are set in that order.
 */
using Parser.Base;
using Parser.TSQL.Synapse;

internal sealed class TableOptionsNode2 : AstNode
{
    private TableOptionType _tableOptionType;
    private ClusteringOptionsNode _first;
    private DistributionNode2 _second;
    private PartitionRangeNode2 _third;
    private SimpleName _fourth;

    public TableOptionsNode2(TextRange textRange) : base(textRange)
    {
    }

    internal TableOptionType GetTableOptionType() => _tableOptionType;

    internal void SetTableOptionType(TableOptionType value) => _tableOptionType = value;

    [Child]
    internal ClusteringOptionsNode First
    {
        get => _first;
        set { _first = value; value?.SetParentNode(this); }
    }

    [Child]
    internal DistributionNode2 Second
    {
        get => _second;
        set { _second = value; value?.SetParentNode(this); }
    }

    [Child]
    internal PartitionRangeNode2 Third
    {
        get => _third;
        set { _third = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Fourth
    {
        get => _fourth;
        set { _fourth = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(TableOptionsNode2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null) visitor.Visit(First);
        if (Second != null) visitor.Visit(Second);
        if (Third != null) visitor.Visit(Third);
        if (Fourth != null) visitor.Visit(Fourth);
        base.AcceptChildren(ref visitor);
    }
}
