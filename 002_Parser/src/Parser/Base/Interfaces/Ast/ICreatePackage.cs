/*
 * Statement that declares a package.
 */
namespace Parser.Base.Interfaces.Ast;

public interface ICreatePackage : IObjectDeclaration, IStatement
{
}
