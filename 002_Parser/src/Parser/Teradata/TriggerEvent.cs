/*
 * Event that fires a trigger; Invalid (0) is the default value.
 */
namespace Parser.Teradata
{
    /// <summary>Trigger event: DELETE, INSERT, or UPDATE.</summary>
    internal enum TriggerEvent
    {
        Invalid,
        Delete,
        Insert,
        Update
    }
}
