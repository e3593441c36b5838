/*
 * Node for a PL/SQL type body: the type's full name, an optional sharing clause and an array of
 * body items. Name and Sharing are single children, and Items parents each non-null element.
 * Traversal visits the name, then the sharing clause, then the items in array order, then the base
 * traversal.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PlsqlTypeBodySource.
/// </summary>
public class PlsqlTypeBodySource : AstNode
{
    /// <inheritdoc />
    public PlsqlTypeBodySource(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// Type name
    /// </summary>
    [Child]
    public FullName? Name
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc cref="Sharing" />
    [Child]
    public SharingClause? Sharing
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc cref="Items" />
    [Child]
    public PlsqlTypeBodySourceItem[]? Items
    {
        get => field;
        init
        {
            field = value;
            // Null elements in the array are left unparented and are also skipped during
            // traversal, so parenting and visiting cover the same set of items.
            if (value is not null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PlsqlTypeBodySource);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null) visitor.Visit(Name);
        if (Sharing is not null) visitor.Visit(Sharing);

        if (Items is not null)
        {
            foreach (var child in Items)
                if (child is not null)
                    visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
