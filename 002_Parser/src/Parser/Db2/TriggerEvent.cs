/*
 * Lists the trigger events: insert, delete or update; Invalid is the zero default.
 */
namespace Parser.Db2
{
    internal enum TriggerEvent
    {
        Invalid,
        Insert,
        Delete,
        Update
    }
}
