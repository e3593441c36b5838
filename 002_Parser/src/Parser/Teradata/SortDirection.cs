/*
 * ASC or DESC sort order; Invalid (0) is the default, not Asc.
 */
namespace Parser.Teradata
{
    /// <summary>Sort direction: ASC or DESC.</summary>
    internal enum SortDirection
    {
        Invalid,
        Asc,
        Desc
    }
}
