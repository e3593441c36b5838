/*
 * Says whether a column expression is standard or a variable operation; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.Omni.Ast;

public enum ColumnExpressionType
{
    Invalid = 0,
    Standard = 1,
    VarOperation = 2
}
