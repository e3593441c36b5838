/*
 * Statement that declares a package body.
 */
namespace Parser.Base.Interfaces.Ast;

public interface ICreatePackageBody : IObjectDeclaration, IStatement
{
}
