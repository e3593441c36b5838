/*
 * An IF statement; the binder looks at the statement of its THEN branch.
 */
namespace Parser.Base.Interfaces.Ast;

public interface IIfStatement : IStatement
{
    IStatement GetThenStatement();
}
