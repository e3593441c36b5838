/*
 * Marks a literal node as a character-string literal.
 */
namespace Parser.Base.Interfaces.Ast;

public interface IStringLiteral : ILiteral
{
}
