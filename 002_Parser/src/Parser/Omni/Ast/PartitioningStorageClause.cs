/*
 * Node that groups a list of partitioning storage items. Setting Items parents every non-null
 * element to this node, and traversal visits the elements in array order.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PartitioningStorageClause.
/// </summary>
public class PartitioningStorageClause : AstNode
{
    /// <inheritdoc />
    public PartitioningStorageClause(TextRange textRange)
        : base(textRange)
    {
    }

    /// <inheritdoc cref="Items" />
    [Child]
    public PartitioningStorageClauseItem[]? Items
    {
        get => field;
        init
        {
            field = value;
            // A null array leaves nothing to parent, and null elements inside the array are passed
            // over rather than dereferenced.
            if (value is not null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PartitioningStorageClause);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items is not null)
        {
            foreach (var child in Items)
                if (child is not null)
                    visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
