/*
 * Sets the contract for statements: it extends IStatement, so every implementer is also a
 * statement and can return its common-form Statement.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.Omni.Ast;

namespace Parser.Omni.Interfaces.Ast;

public interface ICanOmniStatement: IStatement
{
    /// <summary>
    /// Translates <see cref="ICanOmniStatement"/> to a Omni <see cref="Ast.Statement"/>.
    /// </summary>
    Statement AsOmniStatement();
}
