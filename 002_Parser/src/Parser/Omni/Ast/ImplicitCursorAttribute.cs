/*
 * Represents an implicit cursor attribute expression. Type and BulkExceptionsMember are plain
 * values that are never visited. The two optional index expressions are linked back to this node
 * on init and visited row-count index first, then exceptions index, then the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Implicit cursor attribute.
/// </summary>
public sealed class ImplicitCursorAttribute : Expression
{
    public ImplicitCursorAttribute(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// Index must return values of INTEGER type.
    /// </summary>
    [Child]
    public Expression? BulkRowCountIndex
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Index must return values of INTEGER type.
    /// </summary>
    [Child]
    public Expression? BulkExceptionsIndex
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Type is stored independently of the index children; nothing here ties a given Type to a
    /// particular index being set.
    /// </summary>
    public ImplicitCursorAttributeType Type { get; init; }
    public BulkExceptionsType BulkExceptionsMember { get; init; }

    public override string NodeName => nameof(ImplicitCursorAttribute);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (BulkRowCountIndex is not null) visitor.Visit(BulkRowCountIndex);
        if (BulkExceptionsIndex is not null) visitor.Visit(BulkExceptionsIndex);

        base.AcceptChildren(ref visitor);
    }
}
