/*
 * Marks a node as a literal value.
 */
namespace Parser.Base.Interfaces.Ast;

public interface ILiteral
{
}
