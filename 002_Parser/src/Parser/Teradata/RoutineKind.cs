/*
 * Routine kind, function or method; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Routine kind: function or method.</summary>
    internal enum RoutineKind
    {
        Invalid,
        Function,
        Method
    }
}
