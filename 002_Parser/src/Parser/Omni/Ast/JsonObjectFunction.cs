/*
 * Models the JSON_OBJECT constructor: an array of JsonObjectEntry pairs plus optional
 * null-handling and RETURNING clauses and STRICT and WITH UNIQUE KEYS flags. Each clause and each
 * non-null entry is linked to this node when initialized, and nothing can be reassigned
 * afterwards.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents a JSON_OBJECT() function.
/// </summary>
public sealed class JsonObjectFunction : BaseFunctionExpression
{
    /// <summary>
    /// Initializes a new instance of the <see cref="JsonObjectFunction"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public JsonObjectFunction(TextRange textRange) : base(textRange)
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
    /// Indicates whether the WITH UNIQUE KEYS option is specified.
    /// </summary>
    public bool WithUniqueKeys { get; init; }

    /// <summary>
    /// The array of key-value pairs in the JSON object.
    /// </summary>
    [Child]
    public JsonObjectEntry[]? Entries
    {
        get => field;
        init
        {
            field = value;
            // A null array is stored as null; null slots within a non-null array are kept but not
            // linked.
            if (value is not null)
            {
                foreach (JsonObjectEntry entry in value)
                {
                    entry?.SetParentNode(this);
                }
            }
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(JsonObjectFunction);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The clauses are visited first, OnNullClause then Returning, followed by the entries in
        // array order with null slots skipped and then the base class's children; entries [k1:v1,
        // null] with no clauses give a single entry visit.
        if (OnNullClause is not null)
        {
            visitor.Visit(OnNullClause);
        }
        if (Returning is not null)
        {
            visitor.Visit(Returning);
        }
        if (Entries is not null)
        {
            foreach (JsonObjectEntry entry in Entries)
            {
                if (entry is not null)
                {
                    visitor.Visit(entry);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
