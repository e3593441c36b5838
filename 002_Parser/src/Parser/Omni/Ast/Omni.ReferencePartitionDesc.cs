/*
 * Represents one reference-partition entry as a tree node, with an optional partition name and
 * partition description. Both children are parented to this node and visited name first, then
 * description.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>[PARTITION partition_name] [segment_attributes_clause]</c>
/// </summary>
public sealed class ReferencePartitionDesc(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public Identifier? Partition
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public TablePartitionDescription? TablePartitionDescription
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ReferencePartitionDesc);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Partition != null) visitor.Visit(Partition);
        // The description is visited after the name whether or not the name is present.
        if (TablePartitionDescription != null) visitor.Visit(TablePartitionDescription);

        base.AcceptChildren(ref visitor);
    }
}
