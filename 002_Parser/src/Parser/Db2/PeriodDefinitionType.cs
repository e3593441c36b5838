/*
 * Period kind in a table definition, which is business time or system time.
 */
namespace Parser.Db2;

internal enum PeriodDefinitionType
{
    Invalid,
    BusinessTime,
    SystemTime
}
