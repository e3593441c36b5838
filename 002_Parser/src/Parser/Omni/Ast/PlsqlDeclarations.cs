/*
 * Node holding an ordered array of PL/SQL declaration items. Setting Items parents every non-null
 * item to this node.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PlsqlDeclarations.
/// </summary>
public sealed class PlsqlDeclarations : AstNode
{
    /// <inheritdoc />
    public PlsqlDeclarations(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// plsql_declarations_part_leading
    /// </summary>
    [Child]
    public PlsqlDeclarationsItem[]? Items
    {
        get => field;
        init
        {
            field = value;
            if (value is not null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PlsqlDeclarations);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Items are visited in array order; a null array and null slots are both skipped.
        if (Items is not null)
        {
            foreach (var child in Items)
                if (child is not null)
                    visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
