/*
 * Models a test of whether an expression is false, with Not switching it to the negated IS NOT
 * FALSE form; the tested expression is the node's one child and is linked back to this node when
 * the initializer sets it.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents an IS FALSE or IS NOT FALSE expression.
/// </summary>
public sealed class IsFalseExpression : Expression
{
    /// <summary>
    /// Initializes a new instance of the <see cref="IsFalseExpression"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public IsFalseExpression(TextRange textRange) : base(textRange)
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
            // The null-conditional call lets the initializer take null, which leaves the test with
            // no operand instead of throwing.
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Indicates whether the NOT keyword is present (IS NOT FALSE).
    /// </summary>
    public bool Not { get; init; }

    /// <inheritdoc />
    public override string NodeName => nameof(IsFalseExpression);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }
        base.AcceptChildren(ref visitor);
    }
}
