/*
 * Sub-clause node holding the column identifiers of a pivot FOR list. Setting Columns parents each
 * non-null identifier, and traversal visits them in array order before the base subclause
 * traversal.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PivotForClause.
/// </summary>
public sealed class PivotForClause : Subclause
{
    /// <inheritdoc />
    public PivotForClause(TextRange textRange)
        : base(textRange)
    {
    }

    /// <inheritdoc />
    [Child]
    public Identifier[]? Columns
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
    public override string NodeName => nameof(PivotForClause);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // With no columns set, the node visits nothing of its own.
        if (Columns is not null)
        {
            foreach (var child in Columns)
                if (child is not null)
                    visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
