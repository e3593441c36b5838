/*
 * Statement that declares a directory.
 */
namespace Parser.Base.Interfaces.Ast;

public interface ICreateDirectory : IObjectDeclaration, IStatement
{
}
