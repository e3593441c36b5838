/*
 * Models the JSON_ARRAY constructor: a list of JsonArrayElement nodes plus optional null-handling
 * and RETURNING clauses and a STRICT flag. Every clause and every non-null element is linked to
 * this node when initialized.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents a JSON_ARRAY() function.
/// </summary>
public sealed class JsonArrayFunction : BaseFunctionExpression
{
    /// <summary>
    /// Initializes a new instance of the <see cref="JsonArrayFunction"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public JsonArrayFunction(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The null handling clause.
    /// </summary>
    [Child]
    public JsonOnNullClause? OnNullClause
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The returning clause specifying the output type.
    /// </summary>
    [Child]
    public JsonReturningClause? Returning
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Indicates whether the STRICT option is specified.
    /// </summary>
    public bool Strict { get; init; }

    /// <summary>
    /// The array of elements in the JSON array.
    /// </summary>
    [Child]
    public JsonArrayElement[]? Elements
    {
        get => field;
        init
        {
            field = value;
            // A null array leaves Elements null, and null slots within the array are stored but
            // skipped when linking.
            if (value is not null)
            {
                foreach (JsonArrayElement element in value)
                {
                    element?.SetParentNode(this);
                }
            }
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(JsonArrayFunction);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The two clauses are visited before any element, then the elements in array order with
        // null slots skipped, then the base class's children; with elements [a, null, b] and only
        // a RETURNING clause, the visitor sees returning, a, b.
        if (OnNullClause is not null)
        {
            visitor.Visit(OnNullClause);
        }
        if (Returning is not null)
        {
            visitor.Visit(Returning);
        }
        if (Elements is not null)
        {
            foreach (JsonArrayElement element in Elements)
            {
                if (element is not null)
                {
                    visitor.Visit(element);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
