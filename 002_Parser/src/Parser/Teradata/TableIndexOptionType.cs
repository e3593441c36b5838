/*
 * Index or partitioning option on a table; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Table index option type.</summary>
    internal enum TableIndexOptionType
    {
        Invalid,
        UniqueIndex,
        PrimaryAmpIndex,
        PrimaryIndex,
        Index,
        NoPrimaryIndex,
        PartitionBy
    }
}
