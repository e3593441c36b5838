/*
 * Base for Teradata expression nodes, each of which must convert itself to an Omni expression.
 */
using Parser.Base;
using Parser.Omni.Ast;

namespace Parser.Teradata.Ast;

public abstract class Expression(TextRange textRange) : AstNode(textRange), Base.Interfaces.Ast.IExpression
{
    public virtual object? Evaluate()
    {
        // Subclasses that do not override this throw on every call.
        throw new Base.ParserException("Expression not Implemented");
    }

    public abstract Omni.Ast.Expression AsOmniExpression();
}
