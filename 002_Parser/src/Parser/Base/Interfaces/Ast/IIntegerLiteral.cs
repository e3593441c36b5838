/*
 * AsInt32 and AsInt64 cast AsDecimal, truncating toward zero.
 */
namespace Parser.Base.Interfaces.Ast;

public interface IIntegerLiteral : ILiteral, IEvaluatable
{
    decimal AsDecimal();

    int AsInt32() => (int)AsDecimal();

    long AsInt64() => (long)AsDecimal();
}
