/*
 * Table distribution method, which is hash, random or replication, with Invalid as zero.
 */
namespace Parser.Db2;

internal enum DistributeByType
{
    Invalid,
    Hash,
    Random,
    Replication
}
