/*
 * Kind of object named in RENAME; Invalid (0) is the default value.
 */
namespace Parser.Teradata
{
    /// <summary>Kind of object in RENAME statement.</summary>
    internal enum RenameObjectKind
    {
        Invalid,
        Function,
        Macro,
        Procedure,
        Table,
        Trigger,
        View
    }
}
