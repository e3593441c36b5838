/*
 * Statement that declares a sequence.
 */
namespace Parser.Base.Interfaces.Ast;

public interface ICreateSequence : IObjectDeclaration, IStatement
{
}
