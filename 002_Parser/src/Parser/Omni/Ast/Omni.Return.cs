/*
 * Statement node for RETURN with one optional value expression. The value can be reassigned after
 * construction and is re-parented to this statement each time.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>RETURN expr</c>
/// </summary>
public sealed class Return(TextRange textRange) : Statement(textRange)
{
    [Child]
    public Expression? Value
    {
        get;
        set { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(Return);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // When Value is null, only the base call runs.
        if (Value != null)
            visitor.Visit(Value);

        base.AcceptChildren(ref visitor);
    }
}
