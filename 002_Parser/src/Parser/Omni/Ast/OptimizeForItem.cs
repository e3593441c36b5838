/*
 * One item of an OPTIMIZE FOR query hint: a variable and the value to optimize it for.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OptimizeForItem(TextRange textRange) : AstNode(textRange)
{
    [Child] public Identifier? Variable { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Expression? Value { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(OptimizeForItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Variable is not null)
            visitor.Visit(Variable);
        if (Value is not null)
            visitor.Visit(Value);

        base.AcceptChildren(ref visitor);
    }
}
