/*
 * Options that may follow a create-index key list. They include clustering, reverse scans, null
 * keys, free space, compression, partitioning, tablespace placement and XML indexing.
 */
namespace Parser.Db2;

internal enum IndexOptionType
{
    Invalid,
    AllowReverseScans,
    Cluster,
    CollectStatistics,
    CompressNo,
    CompressYes,
    DisallowReverseScans,
    ExcludeNullKeys,
    Extend,
    Include,
    IncludeNullKeys,
    InTablespace,
    Level2PctFree,
    MinPctUsed,
    NotPartitioned,
    PageSplit,
    Partitioned,
    PctFree,
    SpecificationOnly,
    XmlIndex
}
