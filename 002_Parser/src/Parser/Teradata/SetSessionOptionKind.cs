/*
 * Option kind in SET SESSION; Other is 0, so default(SetSessionOptionKind) falls back to Other
 * rather than to a named option.
 */
namespace Parser.Teradata
{
    /// <summary>Kind of session option in SET SESSION statement.</summary>
    internal enum SetSessionOptionKind
    {
        Other,
        Account,
        Calendar,
        CharacterSet,
        Characteristics,
        Collation,
        Constraint,
        Database,
        Dateform,
        DebugFunction,
        DotNotation,
        IsolatedLoading,
        FunctionTrace,
        JsonIgnoreErrors,
        SearchPath,
        SequencedValidTime
    }
}
