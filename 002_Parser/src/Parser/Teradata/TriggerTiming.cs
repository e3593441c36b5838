/*
 * When a trigger fires; Invalid (0) is the default, then After (1) and Before (2).
 */
namespace Parser.Teradata
{
    /// <summary>Trigger timing: BEFORE, AFTER, or INSTEAD OF.</summary>
    internal enum TriggerTiming
    {
        Invalid,
        After,
        Before,
        InsteadOf
    }
}
