/*
 * A real (floating-point) literal of the tree: its value read as a double. The Teradata and Db2
 * real literal nodes implement it, as the integer literals implement IIntegerLiteral.
 */
namespace Parser.Base.Interfaces.Ast;

public interface IRealLiteral : ILiteral, IEvaluatable
{
    double AsDouble();
}
