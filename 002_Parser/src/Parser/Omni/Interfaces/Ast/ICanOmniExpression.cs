/*
 * Sets the contract for dialect parse nodes that can be turned into a common-form Expression
 * through one method. The interface holds no state of its own.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.Omni.Ast;

namespace Parser.Omni.Interfaces.Ast;

public interface ICanOmniExpression
{
    /// <summary>
    /// Translates <see cref="ICanOmniExpression"/> to a Omni <see cref="Ast.Expression"/>.
    /// </summary>
    Expression AsOmniExpression();
}
