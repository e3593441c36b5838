/*
 * Describes how two joined sources are matched: an ON condition, a USING-style NamedColumnsJoin,
 * or neither, tagged with a JoinSpecificationType. Both children are linked to this node when
 * initialized and cannot be reassigned.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Represents a join specification.
/// </summary>
public sealed class JoinSpecification : AstNode
{
    /// <inheritdoc />
    public JoinSpecification(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Represents an on-clause condition of a join.
    /// </summary>
    [Child]
    public Expression? Condition
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents a using clause of a join.
    /// </summary>
    [Child]
    public NamedColumnsJoin? NamedColumns
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents the type of the join.
    /// </summary>
    public JoinSpecificationType Type { get; init; }

    /// <inheritdoc />
    public override string NodeName => nameof(JoinSpecification);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Condition is visited before NamedColumns; nothing here prevents both from being set, in
        // which case the visitor receives both in that order.
        if (Condition is not null)
        {
            visitor.Visit(Condition);
        }

        if (NamedColumns is not null)
        {
            visitor.Visit(NamedColumns);
        }

        base.AcceptChildren(ref visitor);
    }
}
