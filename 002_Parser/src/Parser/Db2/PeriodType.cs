/*
 * Data types a period column may use, including the time zone variants.
 */
namespace Parser.Db2;

internal enum PeriodType
{
    Invalid,
    Date,
    Time,
    Timestamp,
    TimestampTz,
    TimeTz
}
