/*
 * Expression node that wraps one optional standard function call. The init accessor parents the
 * call to this node, and AcceptChildren hands the call to the visitor before deferring to the base
 * expression traversal.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PartitionFunction.
/// </summary>
public sealed class PartitionFunction : Expression
{
    /// <inheritdoc />
    public PartitionFunction(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// FUNCTION
    /// </summary>
    [Child]
    public StandardFunctionExpression? Function
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PartitionFunction);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Function is not null) visitor.Visit(Function);

        base.AcceptChildren(ref visitor);
    }
}
