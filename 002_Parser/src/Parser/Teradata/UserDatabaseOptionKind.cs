/*
 * Option kinds on a user or database definition; Invalid (0) is the default, and Fallback (16) and
 * NoFallback (17) are separate members rather than one flag.
 */
namespace Parser.Teradata
{
    /// <summary>Kind of user/database option.</summary>
    internal enum UserDatabaseOptionKind
    {
        Invalid,
        Perm,
        Spool,
        Temporary,
        Account,
        Password,
        Startup,
        DefaultDatabase,
        DefaultRole,
        DefaultJournalTable,
        DefaultMap,
        DefaultCharacterSet,
        Collation,
        Profile,
        TimeZone,
        Dateform,
        Fallback,
        NoFallback,
        Journal,
        Transform,
        Constraint
    }
}
