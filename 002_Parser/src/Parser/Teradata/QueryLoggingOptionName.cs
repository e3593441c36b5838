/*
 * Option names in query-logging statements; Invalid (0) is the default, and members share
 * spellings with TokenId but not numbers, e.g. Sql is 1 here and 416 there.
 */
namespace Parser.Teradata
{
    /// <summary>Query logging option names.</summary>
    internal enum QueryLoggingOptionName
    {
        Invalid,
        Sql,
        Objects,
        Stepinfo,
        Statsusage,
        Detailed,
        Text,
        Explain,
        Verbose,
        Xmlplan,
        Usecount,
        Rules,
        All,
        Alldbql,
        Alltdwm,
        Detaildiag,
        Stepetthreshold
    }
}
