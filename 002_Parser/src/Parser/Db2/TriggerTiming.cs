/*
 * Lists trigger timing kinds; NoCascadeBefore (1) and Before (2) are separate values.
 */
namespace Parser.Db2
{
    internal enum TriggerTiming
    {
        Invalid,
        NoCascadeBefore,
        Before,
        After,
        InsteadOf
    }
}
