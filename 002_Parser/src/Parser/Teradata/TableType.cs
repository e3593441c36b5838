/*
 * SET or MULTISET table kind; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Table type: SET or MULTISET.</summary>
    internal enum TableType
    {
        Invalid,
        Set,
        Multiset
    }
}
