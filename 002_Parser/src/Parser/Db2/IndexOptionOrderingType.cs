/*
 * Ordering choice inside an index option: default, hash or values.
 */
namespace Parser.Db2;

internal enum IndexOptionOrderingType
{
    Invalid,
    Default,
    Hash,
    Values
}
