/*
 * Lists trigger granularities; the zero default is NotSpecified, not an error value.
 */
namespace Parser.Db2
{
    internal enum TriggerGranularity
    {
        NotSpecified,
        ForEachRow,
        ForEachStatement
    }
}
