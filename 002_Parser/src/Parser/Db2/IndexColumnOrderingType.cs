/*
 * Sort order of an index key column: ascending, descending or random.
 */
namespace Parser.Db2;

internal enum IndexColumnOrderingType
{
    Invalid,
    Ascending,
    Descending,
    Random
}
