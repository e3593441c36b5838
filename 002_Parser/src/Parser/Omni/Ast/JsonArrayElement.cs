/*
 * Represents one element inside a JSON array constructor: the value expression, linked to this
 * node when initialized, and a FormatJson flag recording whether FORMAT JSON was given for it.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents an element in a JSON array.
/// </summary>
public sealed class JsonArrayElement : AstNode
{
    /// <summary>
    /// Initializes a new instance of the <see cref="JsonArrayElement"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public JsonArrayElement(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The expression representing the element value.
    /// </summary>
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

    /// <summary>
    /// Indicates whether the FORMAT JSON keyword is present.
    /// </summary>
    public bool FormatJson { get; init; }

    /// <inheritdoc />
    public override string NodeName => nameof(JsonArrayElement);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The flag is not a node, so the expression is the only child handed to the visitor before
        // the base class's children.
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }
        base.AcceptChildren(ref visitor);
    }
}
