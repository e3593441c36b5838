/*
 * Represents one key-value pair inside a JSON object constructor, with both expressions linked to
 * this node when initialized and a FormatJson flag recording whether FORMAT JSON was given.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents a key-value pair in a JSON object.
/// </summary>
public sealed class JsonObjectEntry : AstNode
{
    /// <summary>
    /// Initializes a new instance of the <see cref="JsonObjectEntry"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public JsonObjectEntry(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The key expression.
    /// </summary>
    [Child]
    public Expression? Key
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The value expression.
    /// </summary>
    [Child]
    public Expression? Value
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Indicates whether the FORMAT JSON keyword is present.
    /// </summary>
    public bool FormatJson { get; init; }

    /// <inheritdoc />
    public override string NodeName => nameof(JsonObjectEntry);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Key is always visited before Value, so a visitor collecting pairs can rely on that
        // order; either side is skipped when unset, and the FormatJson flag never reaches the
        // visitor.
        if (Key is not null)
        {
            visitor.Visit(Key);
        }
        if (Value is not null)
        {
            visitor.Visit(Value);
        }
        base.AcceptChildren(ref visitor);
    }
}
