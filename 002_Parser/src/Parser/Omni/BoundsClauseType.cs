/*
 * Lists bounds clause forms: a range, or a collection's indices or values.
 */
namespace Parser.Omni
{
    public enum BoundsClauseType
    {
        Invalid,
        IndicesOfCollection,
        Range,
        ValuesOfCollection
    }
}
