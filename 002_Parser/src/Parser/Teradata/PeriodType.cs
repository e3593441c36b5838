/*
 * Element type of a PERIOD value; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Period data type.</summary>
    internal enum PeriodType
    {
        Invalid,
        Date,
        Time,
        TimeTz,
        Timestamp,
        TimestampTz
    }
}
