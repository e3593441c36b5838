/*
 * Lists the cryptographic provider changes: from file, enable or disable; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterCryptographicProviderType
{
    Invalid = 0,
    Disable = 1,
    Enable = 2,
    FromFile = 3
}
