/*
 * Labeled duration units. Singular and plural spellings are distinct members, so Day never equals
 * Days.
 */
namespace Parser.Db2;

internal enum DurationType
{
    Invalid,
    Day,
    Days,
    Hour,
    Hours,
    Microsecond,
    Microseconds,
    Minute,
    Minutes,
    Month,
    Months,
    Second,
    Seconds,
    Year,
    Years
}
