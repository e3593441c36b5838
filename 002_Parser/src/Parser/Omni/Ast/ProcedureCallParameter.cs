/*
 * One argument of a procedure call.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ProcedureCallParameter(TextRange textRange) : AstNode(textRange)
{
    [Child] public Expression? Expression { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(ProcedureCallParameter);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
            visitor.Visit(Expression);

        base.AcceptChildren(ref visitor);
    }
}
