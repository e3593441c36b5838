/*
 * Form of a period specification in a query: AS OF, BETWEEN or FROM TO.
 */
namespace Parser.Db2;

internal enum PeriodSpecificationType
{
    Invalid,
    AsOf,
    Between,
    FromTo
}
