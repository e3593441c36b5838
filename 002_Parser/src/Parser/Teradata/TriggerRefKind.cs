/*
 * NEW or OLD alias in REFERENCING; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Trigger REFERENCING alias: NEW or OLD.</summary>
    internal enum TriggerRefKind
    {
        Invalid,
        New,
        Old
    }
}
