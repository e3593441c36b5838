/*
 * Models a TRUE test on an expression, negated to IS NOT TRUE when Not is set; the operand is
 * fixed at initialization and linked back to this node.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents an IS TRUE or IS NOT TRUE expression.
/// </summary>
public sealed class IsTrueExpression : Expression
{
    /// <summary>
    /// Initializes a new instance of the <see cref="IsTrueExpression"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public IsTrueExpression(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The expression being tested.
    /// </summary>
    [Child]
    public Expression? Expression
    {
        get => field;
        init
        {
            field = value;
            // Null is accepted and simply leaves the test without an operand.
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Indicates whether the NOT keyword is present (IS NOT TRUE).
    /// </summary>
    public bool Not { get; init; }

    /// <inheritdoc />
    public override string NodeName => nameof(IsTrueExpression);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The operand is the only child visited here; the Not flag is plain data and never reaches
        // the visitor.
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }
        base.AcceptChildren(ref visitor);
    }
}
