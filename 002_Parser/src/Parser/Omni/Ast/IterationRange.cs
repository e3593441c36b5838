/*
 * Holds the bounds of a loop range: a required start and end plus an optional step, each linked to
 * this node as its parent when assigned and visited in that order.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents an iteration range.
/// </summary>
public class IterationRange : AstNode
{
    /// <inheritdoc />
    public IterationRange(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Represents the start of an iteration range.
    /// </summary>
    [Child]
    public required Expression Start
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents the end of an iteration range.
    /// </summary>
    [Child]
    public required Expression End
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents the step of an iteration range.
    /// </summary>
    [Child]
    public Expression? Step
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(IterationRange);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Start and End are required, so an object initializer must set them, yet they are
        // null-checked the same way as the optional Step. For a range with start 1, end 10 and no
        // step, the visitor sees the 1 node, then the 10 node, and Step is skipped.
        if (Start is not null)
        {
            visitor.Visit(Start);
        }
        if (End is not null)
        {
            visitor.Visit(End);
        }
        if (Step is not null)
        {
            visitor.Visit(Step);
        }
        base.AcceptChildren(ref visitor);
    }
}
