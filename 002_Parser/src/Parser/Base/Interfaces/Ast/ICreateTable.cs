/*
 * Statement that declares a table.
 */
namespace Parser.Base.Interfaces.Ast;

public interface ICreateTable : IObjectDeclaration, IStatement
{
}
