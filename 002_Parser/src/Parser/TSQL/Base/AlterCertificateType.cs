/*
 * Lists the certificate changes: remove the key, set a private key, or set begin-dialog
 * activation; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterCertificateType
{
    Invalid = 0,
    RemoveKey = 1,
    WithActiveForBeginDialog = 2,
    WithPrivateKey = 3
}
