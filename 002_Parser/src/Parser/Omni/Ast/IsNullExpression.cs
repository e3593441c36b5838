/*
 * Models a NULL test on an expression, where Not selects the IS NOT NULL form; the operand is the
 * single child, set once through the initializer and linked to this node as its parent.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents an IS NULL or IS NOT NULL expression.
/// </summary>
public sealed class IsNullExpression : Expression
{
    /// <summary>
    /// Initializes a new instance of the <see cref="IsNullExpression"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public IsNullExpression(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The expression being tested for NULL.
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
    /// Indicates whether the NOT keyword is present (IS NOT NULL).
    /// </summary>
    public bool Not { get; init; }

    /// <inheritdoc />
    public override string NodeName => nameof(IsNullExpression);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // An unset operand is skipped, so the visitor then sees only what the base class's
        // AcceptChildren passes on.
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }
        base.AcceptChildren(ref visitor);
    }
}
