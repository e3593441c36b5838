/*
 * Syntax node for one partition-by item, with an optional operator-class identifier and an
 * optional expression. Each init accessor stores the child and points the child's parent back at
 * this node, so a tree built with object initializers is linked both ways without a separate pass.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PartitionByItem.
/// </summary>
public sealed class PartitionByItem : AstNode
{
    /// <inheritdoc />
    public PartitionByItem(TextRange textRange)
        : base(textRange)
    {
    }

    /// <inheritdoc cref="OpClass" />
    [Child]
    public Identifier? OpClass
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc cref="Expression" />
    [Child]
    public Expression? Expression
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PartitionByItem);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Visitors see OpClass before Expression. Null children are skipped, and the base
        // traversal always runs last.
        if (OpClass is { } opclass) visitor.Visit(opclass);
        if (Expression is { } expression) visitor.Visit(expression);

        base.AcceptChildren(ref visitor);
    }
}
