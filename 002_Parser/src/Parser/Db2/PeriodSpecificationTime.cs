/*
 * Period named in a query's period specification. It has the same members as PeriodDefinitionType
 * but is a separate type.
 */
namespace Parser.Db2;

internal enum PeriodSpecificationTime
{
    Invalid,
    BusinessTime,
    SystemTime
}
