/*
 * Set operators between queries, each with and without ALL, plus None.
 */
namespace Parser.Db2;

internal enum QueryJoinType
{
    Invalid,
    Except,
    ExceptAll,
    Intersect,
    IntersectAll,
    None,
    Union,
    UnionAll
}
