/*
 * Field ranges an interval may be restricted to, either single fields or from-to pairs, plus None.
 */
namespace Parser.Db2;

internal enum IntervalRestrictionType
{
    Invalid,
    Day,
    DayToHour,
    DayToMinute,
    DayToSecond,
    Hour,
    HourToMinute,
    HourToSecond,
    Minute,
    MinuteToSecond,
    Month,
    None,
    Second,
    Year,
    YearToMonth
}
