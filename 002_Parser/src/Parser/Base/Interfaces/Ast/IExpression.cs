/*
 * Marks a node as an expression of some dialect's tree.
 */
namespace Parser.Base.Interfaces.Ast;

public interface IExpression
{
}
