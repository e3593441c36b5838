/*
 * Single time fields an interval can be measured in, from year through second.
 */
namespace Parser.Db2;

internal enum IntervalType
{
    Invalid,
    Day,
    Hour,
    Minute,
    Month,
    Second,
    Year
}
