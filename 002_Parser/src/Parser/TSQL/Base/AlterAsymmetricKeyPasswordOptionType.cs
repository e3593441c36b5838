/*
 * Says whether a key password option is for decryption or for encryption; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterAsymmetricKeyPasswordOptionType
{
    Invalid = 0,
    Decryption = 1,
    Encryption = 2
}
