/*
 * Set operator between two queries; the default is None (0), not Invalid (1), so an unset value
 * means no operator.
 */
namespace Parser.Teradata
{
    /// <summary>Set operation join type: UNION, EXCEPT, INTERSECT, MINUS.</summary>
    internal enum QueryJoinType
    {
        None,
        Invalid,
        Union,
        UnionAll,
        Except,
        Intersect,
        Minus
    }
}
