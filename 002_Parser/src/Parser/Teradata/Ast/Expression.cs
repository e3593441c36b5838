/*
 * Base for Teradata expression nodes; those that have an Omni counterpart convert themselves to it.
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

    /// <summary>
    /// Subclasses that can be translated override this; the base version throws, as on the Db2 side.
    /// </summary>
    public virtual Omni.Ast.Expression AsOmniExpression()
        => throw new Base.ParserException("Not translatable");
}
