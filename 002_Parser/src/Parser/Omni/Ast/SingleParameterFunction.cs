/*
 * Abstract base for function expressions that take one argument. The argument is stored in
 * Expression and visited before the base class's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public abstract class SingleParameterFunction(TextRange textRange) : Expression(textRange)
{
    [Child] public Expression Expression { get; init { field = value; SetParent(value); } }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
            visitor.Visit(Expression);

        base.AcceptChildren(ref visitor);
    }
}
