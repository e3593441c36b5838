/*
 * Statement that declares a user-defined type.
 */
namespace Parser.Base.Interfaces.Ast;

public interface ICreateType : IObjectDeclaration, IStatement
{
}
