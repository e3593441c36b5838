/*
 * Trigger granularity, ROW or STATEMENT; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Trigger FOR EACH: ROW or STATEMENT.</summary>
    internal enum TriggerForEach
    {
        Invalid,
        Row,
        Statement
    }
}
