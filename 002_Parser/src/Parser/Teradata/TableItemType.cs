/*
 * Kind of item in a table definition; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Table item type.</summary>
    internal enum TableItemType
    {
        Invalid,
        Column,
        Period,
        Normalization,
        TableConstraint
    }
}
