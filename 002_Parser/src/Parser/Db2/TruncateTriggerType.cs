/*
 * Lists the delete-trigger choices for a truncate; None is the zero default.
 */
namespace Parser.Db2
{
    internal enum TruncateTriggerType
    {
        None,
        IgnoreDeleteTriggers,
        RestrictWhenDeleteTriggers,
    }
}
