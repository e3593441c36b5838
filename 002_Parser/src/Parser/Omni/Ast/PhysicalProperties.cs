/*
 * Node that owns an array of physical properties items, parenting each non-null one and visiting
 * them in array order before the base traversal.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PhysicalProperties.
/// </summary>
public sealed class PhysicalProperties : AstNode
{
    /// <inheritdoc />
    public PhysicalProperties(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// Physical properties items.
    /// </summary>
    [Child]
    public required PhysicalPropertiesItem[] Items
    {
        get => field;
        init
        {
            // Items is required, so every initializer must name it, but null can still be passed
            // explicitly. The null checks here and in AcceptChildren keep that case from throwing.
            field = value;
            if (value is not null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PhysicalProperties);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items is not null)
        {
            foreach (var item in Items)
                if (item is not null)
                    visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
