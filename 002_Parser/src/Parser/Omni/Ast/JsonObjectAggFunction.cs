/*
 * Models the JSON_OBJECTAGG aggregate, which builds an object from a key expression and a value
 * expression, with optional null-handling and RETURNING clauses and WITH UNIQUE KEYS and STRICT
 * flags. All four children are linked to this node when initialized and are fixed after that.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents a JSON_OBJECTAGG() function.
/// </summary>
public sealed class JsonObjectAggFunction : BaseFunctionExpression
{
    /// <summary>
    /// Initializes a new instance of the <see cref="JsonObjectAggFunction"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public JsonObjectAggFunction(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The key expression for the JSON object.
    /// </summary>
    [Child]
    public Expression? KeyExpression
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The value expression for the JSON object.
    /// </summary>
    [Child]
    public Expression? ValueExpression
    {
        get => field;
        init
        {
            field = value;
            // The value is linked independently of the key, so either can be absent; a missing key
            // or value is not rejected here.
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The null handling option.
    /// </summary>
    [Child]
    public JsonOnNullClause? OnNull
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
    /// Indicates whether the WITH UNIQUE KEYS option is set.
    /// </summary>
    public bool WithUniqueKeys { get; init; }

    /// <summary>
    /// Indicates whether the STRICT option is set.
    /// </summary>
    public bool Strict { get; init; }

    /// <inheritdoc />
    public override string NodeName => nameof(JsonObjectAggFunction);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Key is visited before value, then OnNull and Returning, each only when set, and finally
        // the base class's children; an aggregate with key and value but neither clause gives
        // exactly two visits from this method before the base call.
        if (KeyExpression is not null)
        {
            visitor.Visit(KeyExpression);
        }
        if (ValueExpression is not null)
        {
            visitor.Visit(ValueExpression);
        }
        if (OnNull is not null)
        {
            visitor.Visit(OnNull);
        }
        if (Returning is not null)
        {
            visitor.Visit(Returning);
        }
        base.AcceptChildren(ref visitor);
    }
}
