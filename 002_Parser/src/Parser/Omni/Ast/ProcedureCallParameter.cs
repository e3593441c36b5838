/*
 * One argument of a procedure call: the value, the parameter name it is passed to (@p = value)
 * and the OUTPUT marker.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ProcedureCallParameter(TextRange textRange) : AstNode(textRange)
{
    [Child] public Expression? Expression { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Identifier? Name { get; init { field = value; value?.SetParentNode(this); } }

    public bool Output { get; init; }

    public override string NodeName => nameof(ProcedureCallParameter);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
            visitor.Visit(Expression);
        if (Name is not null)
            visitor.Visit(Name);

        base.AcceptChildren(ref visitor);
    }
}
