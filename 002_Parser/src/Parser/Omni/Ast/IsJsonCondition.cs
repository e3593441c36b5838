/*
 * Models an IS JSON test on an expression, optionally with NOT, FORMAT JSON and a schema to
 * validate against. Expression is fixed at initialization, while Schema and FormatJson have
 * ordinary setters and can be filled in after the node is built; each assigned node is linked to
 * this one as its parent.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents an IS JSON condition.
/// </summary>
public sealed class IsJsonCondition : Expression
{
    /// <summary>
    /// Initializes a new instance of the <see cref="IsJsonCondition"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public IsJsonCondition(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The expression being tested as JSON.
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
    /// The schema to validate against.
    /// </summary>
    [Child]
    public Expression? Schema
    {
        get => field;
        // Unlike Expression, this is a set accessor, so it runs on every assignment and links each
        // newly assigned schema node to this one.
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Indicates whether the FORMAT JSON keyword is present.
    /// </summary>
    public bool FormatJson { get; set; }

    /// <summary>
    /// Indicates whether the NOT keyword is present.
    /// </summary>
    public bool Not { get; init; }

    /// <inheritdoc />
    public override string NodeName => nameof(IsJsonCondition);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }
        // The schema is visited after the tested expression, so a visitor always meets the operand
        // first.
        if (Schema is not null)
        {
            visitor.Visit(Schema);
        }
        base.AcceptChildren(ref visitor);
    }
}
