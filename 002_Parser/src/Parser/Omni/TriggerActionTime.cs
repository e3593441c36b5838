/*
 * Says when a trigger fires relative to its event. Before is 1 here, but After is 1 in
 * TriggerTiming, so convert between them by name.
 */
namespace Parser.Omni;

public enum TriggerActionTime
{
    Invalid = 0,
    Before = 1,
    After = 2,
    InsteadOf = 3
}
