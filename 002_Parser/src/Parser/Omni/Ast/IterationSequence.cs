/*
 * Describes the source of values for a loop iterator: a sequence type and a Reverse flag, plus up
 * to five optional children, namely a range, a single expression, a condition, a statement and
 * indices of control. Each child is linked to this node when it is initialized, and none of the
 * properties can change after construction. Which children are present is not checked against Type
 * here; AcceptChildren simply visits whichever are set.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents an iteration sequence.
/// </summary>
public class IterationSequence : AstNode
{
    /// <inheritdoc />
    public IterationSequence(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Represents the sequence type.
    /// </summary>
    public IterationSequenceType Type { get; init; }

    /// <summary>
    /// Represents whether the sequence is reversed.
    /// </summary>
    public bool Reverse { get; init; }

    /// <summary>
    /// Represents the range of iteration.
    /// </summary>
    [Child]
    public IterationRange? Range
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents a single expression within the iteration.
    /// </summary>
    [Child]
    public Expression? SingleExpression
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents a condition.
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
    /// Represents the statement associated with the iteration.
    /// </summary>
    [Child]
    public Statement? Statement
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Represents the indices of control.
    /// </summary>
    [Child]
    public IndicesOfControl? IndicesOfControl
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(IterationSequence);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Children are visited in a fixed order: Range, SingleExpression, Condition, Statement,
        // IndicesOfControl, then the base class's children. For a sequence with only a range and a
        // condition, the visitor sees the range node and then the condition, and the other three
        // checks fall through.
        if (Range is not null)
        {
            visitor.Visit(Range);
        }
        if (SingleExpression is not null)
        {
            visitor.Visit(SingleExpression);
        }
        if (Condition is not null)
        {
            visitor.Visit(Condition);
        }
        if (Statement is not null)
        {
            visitor.Visit(Statement);
        }
        if (IndicesOfControl is not null)
        {
            visitor.Visit(IndicesOfControl);
        }
        base.AcceptChildren(ref visitor);
    }
}
