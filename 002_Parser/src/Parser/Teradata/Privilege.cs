/*
 * Privilege named in GRANT or REVOKE; Invalid (0) is the default, so an unset privilege never
 * reads as All.
 */
namespace Parser.Teradata
{
    /// <summary>Privilege type for GRANT/REVOKE.</summary>
    internal enum Privilege
    {
        Invalid,
        All,
        Alter,
        Checkpoint,
        Create,
        Delete,
        Drop,
        Dump,
        Execute,
        Index,
        Insert,
        References,
        Select,
        Update
    }
}
