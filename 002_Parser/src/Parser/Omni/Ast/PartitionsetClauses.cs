/*
 * Node holding an optional list partitionset clause and an optional range partitionset clause,
 * each parented to this node when set. Nothing here stops both being set. Traversal visits the
 * list clause, then the range clause, then the base.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PartitionsetClauses.
/// </summary>
public sealed class PartitionsetClauses : AstNode
{
    /// <inheritdoc />
    public PartitionsetClauses(TextRange textRange)
        : base(textRange)
    {
    }

    /// <inheritdoc cref="ListPartitionset" />
    [Child]
    public ListPartitionsetClause? ListPartitionset
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc cref="RangePartitionset" />
    [Child]
    public RangePartitionsetClause? RangePartitionset
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PartitionsetClauses);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Either child may be null; with both null, the node adds no children of its own to the
        // visit.
        if (ListPartitionset is not null) visitor.Visit(ListPartitionset);
        if (RangePartitionset is not null) visitor.Visit(RangePartitionset);

        base.AcceptChildren(ref visitor);
    }
}
