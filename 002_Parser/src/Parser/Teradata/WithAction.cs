/*
 * DELETE or INSERT action of a WITH clause; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>WITH action type: DELETE or INSERT.</summary>
    internal enum WithAction
    {
        Invalid,
        Delete,
        Insert
    }
}
