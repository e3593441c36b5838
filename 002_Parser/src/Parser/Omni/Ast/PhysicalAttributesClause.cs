/*
 * Node that wraps an ordered array of physical attribute items. Assigning Items parents each
 * non-null item to this node, and traversal visits them in array order, skipping null slots,
 * before the base traversal.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PhysicalAttributesClause.
/// </summary>
public class PhysicalAttributesClause : AstNode
{
    /// <inheritdoc />
    public PhysicalAttributesClause(TextRange textRange)
        : base(textRange)
    {
    }

    /// <inheritdoc cref="Items" />
    [Child]
    public PhysicalAttributeItem[]? Items
    {
        get => field;
        init
        {
            field = value;
            if (value is not null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PhysicalAttributesClause);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A null Items array and an empty one behave alike here: no items are visited.
        if (Items is not null)
        {
            foreach (var child in Items)
                if (child is not null)
                    visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
