/*
 * Lists the kinds of trigger referencing entry, old or new and row or table.
 */
namespace Parser.Db2
{
    internal enum TriggerReferencingKind
    {
        Invalid,
        OldRow,
        NewRow,
        OldTable,
        NewTable
    }
}
