/*
 * Lists the kinds of new owner for a transfer; Invalid is the zero default.
 */
namespace Parser.Db2
{
    internal enum TransferNewOwnerType
    {
        Invalid,
        User,
        Role,
        SessionUser
    }
}
