/*
 * Lists the same three timings as TriggerActionTime, but After and Before swap numbers, so a cast
 * between the two mixes them up.
 */
namespace Parser.Omni;

public enum TriggerTiming
{
    Invalid = 0,
    After = 1,
    Before = 2,
    InsteadOf = 3
}
