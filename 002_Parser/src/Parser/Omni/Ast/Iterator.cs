/*
 * Pairs one or more iterand identifiers with the IterationSequence that supplies their values; the
 * sequence is linked to this node as its parent when initialized.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents an iterator.
/// </summary>
public sealed class Iterator : AstNode
{
    /// <inheritdoc />
    public Iterator(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Represents the iterands.
    /// </summary>
    public required Identifier[] Iterands { get; init; } = [];

    /// <summary>
    /// Represents the iteration sequence.
    /// </summary>
    [Child]
    public required IterationSequence Sequence
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(Iterator);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The sequence is visited before the iterands, and null entries in the iterand array are
        // skipped, so iterands [i, null, j] give the visits sequence, i, j, followed by the base
        // class's children.
        if (Sequence is not null)
        {
            visitor.Visit(Sequence);
        }

        if (Iterands is not null)
        {
            foreach (Identifier c in Iterands)
            {
                if (c is null)
                {
                    continue;
                }
                visitor.Visit(c);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
