/*
 * How two table references are joined; Inner is 0 and thus the default, and Comma is a member
 * separate from Cross.
 */
namespace Parser.Teradata
{
    /// <summary>Table join type: INNER, LEFT, RIGHT, FULL, CROSS JOIN.</summary>
    internal enum TableJoinType
    {
        Inner,
        LeftOuter,
        RightOuter,
        FullOuter,
        Cross,
        Comma
    }
}
