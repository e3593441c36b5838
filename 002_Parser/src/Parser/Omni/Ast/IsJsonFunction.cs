/*
 * Models the IS_JSON function form of the JSON check as a SpecificFunction with one optional
 * argument, which is linked to this node on initialization and is the only child visited before
 * the base class's own children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents an IS_JSON specific function.
/// </summary>
public sealed class IsJsonFunction : SpecificFunction
{
    /// <summary>
    /// Initializes a new instance of the <see cref="IsJsonFunction"/> class.
    /// </summary>
    /// <param name="textRange">The text range in the source code corresponding to this AST node.</param>
    public IsJsonFunction(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The expression to check if it is valid JSON.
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

    /// <inheritdoc />
    public override string NodeName => nameof(IsJsonFunction);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // When Expression was never set, only the base class's AcceptChildren runs.
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }
        base.AcceptChildren(ref visitor);
    }
}
