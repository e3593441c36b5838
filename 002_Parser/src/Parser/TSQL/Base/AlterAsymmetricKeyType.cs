/*
 * Gives the asymmetric key change: remove the key, or set one with a key; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterAsymmetricKeyType
{
    Invalid = 0,
    RemoveKey = 1,
    WithKey = 2
}
