/*
 * Statement that declares a synonym.
 */
namespace Parser.Base.Interfaces.Ast;

public interface ICreateSynonym : IObjectDeclaration, IStatement
{
}
