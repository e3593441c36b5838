/*
 * Statement that declares a trigger.
 */
namespace Parser.Base.Interfaces.Ast;

public interface ICreateTrigger : IObjectDeclaration, IStatement
{
}
