/*
 * Sub-clause node for the IN list of a pivot, storing an enum Type, an integer AnyCount and an
 * array of aliased expressions. Only the aliased expressions are children and visited; Type and
 * AnyCount are plain values a caller reads directly.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PivotInClause.
/// </summary>
public sealed class PivotInClause : Subclause
{
    /// <inheritdoc />
    public PivotInType Type { get; init; }

    /// <inheritdoc />
    public int AnyCount { get; init; }

    /// <inheritdoc />
    public PivotInClause(TextRange textRange)
        : base(textRange)
    {
    }

    /// <inheritdoc />
    [Child]
    public AliasedExpression[]? AliasedExpressions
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
    public override string NodeName => nameof(PivotInClause);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Expressions are visited in array order, skipping null elements.
        if (AliasedExpressions is not null)
        {
            foreach (var child in AliasedExpressions)
                if (child is not null)
                    visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
