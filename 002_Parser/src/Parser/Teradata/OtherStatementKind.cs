/*
 * Names the kind of a miscellaneous statement; Other is 0, so default(OtherStatementKind) and any
 * unset field read as Other rather than as a specific kind.
 */
namespace Parser.Teradata
{
    /// <summary>Kind of miscellaneous statement.</summary>
    internal enum OtherStatementKind
    {
        Other,
        ReplaceQueryLogging,
        Comment,
        Grant,
        Revoke,
        Lock,
        Locking,
        Abort,
        Rollback,
        Commit,
        Checkpoint,
        Give,
        Diagnostic,
        Flush,
        Rename,
        Database,
        Logging,
        Execute,
        Prepare,
        Using,
        Restart
    }
}
