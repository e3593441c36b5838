/*
 * Statement that declares a procedure.
 */
namespace Parser.Base.Interfaces.Ast;

public interface ICreateProcedure : IObjectDeclaration, IStatement
{
}
