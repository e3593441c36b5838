/*
 * Statement that declares a view.
 */
namespace Parser.Base.Interfaces.Ast;

public interface ICreateView : IObjectDeclaration, IStatement
{
}
