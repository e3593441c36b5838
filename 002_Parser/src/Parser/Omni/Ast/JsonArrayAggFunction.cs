/*
 * Models the JSON_ARRAYAGG aggregate: the expression whose values are gathered, an optional ORDER
 * BY for their order in the array, a null-handling clause and a RETURNING clause, plus FORMAT JSON
 * and STRICT flags. All four children are linked to this node when initialized and cannot be
 * reassigned afterwards.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents a JSON_ARRAYAGG() function.
/// </summary>
public sealed class JsonArrayAggFunction : BaseFunctionExpression
{
    /// <summary>
    /// Initializes a new instance of the <see cref="JsonArrayAggFunction"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public JsonArrayAggFunction(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The expression to aggregate into a JSON array.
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
    /// The ORDER BY clause for ordering elements in the array.
    /// </summary>
    [Child]
    public OrderByClause? OrderBy
    {
        get => field;
        init
        {
            field = value;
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
    /// The returning clause for specifying output data types.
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
    /// Indicates whether FORMAT JSON option is set.
    /// </summary>
    public bool FormatJson { get; init; }

    /// <summary>
    /// Indicates whether STRICT option is set.
    /// </summary>
    public bool Strict { get; init; }

    /// <inheritdoc />
    public override string NodeName => nameof(JsonArrayAggFunction);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Children are visited in declaration order, Expression, OrderBy, OnNull, Returning, each
        // only when set, and then the base class's children; for a call with just an expression
        // and an ORDER BY, the visitor sees those two nodes and nothing from the null-handling or
        // returning checks.
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }
        if (OrderBy is not null)
        {
            visitor.Visit(OrderBy);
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
