/*
 * Lists the identity choices for a truncate; None is the zero default.
 */
namespace Parser.Db2
{
    internal enum TruncateIdentityType
    {
        None,
        ContinueIdentity,
        RestartIdentity
    }
}
