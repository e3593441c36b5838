/*
 * ROW or TABLE choice; Invalid (0) is the default value.
 */
namespace Parser.Teradata
{
    /// <summary>Row or table.</summary>
    internal enum RowOrTable
    {
        Invalid,
        Row,
        Table
    }
}
