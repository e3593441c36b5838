/*
 * Wraps a subquery together with the QueryJoinType that joins it, with the subquery linked to this
 * node when initialized and the only child this node visits itself.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents a joined query block.
/// </summary>
public sealed class JoinedQueryBlock : AstNode
{
    /// <inheritdoc />
    public JoinedQueryBlock(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Represents the join type of the query block.
    /// </summary>
    public QueryJoinType JoinType { get; set; }

    /// <summary>
    /// Represents the subquery associated with the join.
    /// </summary>
    [Child]
    public Subquery? Subquery
    {
        get => field;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(JoinedQueryBlock);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A block with no subquery set passes straight to the base class's AcceptChildren.
        if (Subquery is not null)
        {
            visitor.Visit(Subquery);
        }
        base.AcceptChildren(ref visitor);
    }
}
