/*
 * Lists the kinds of trigger, from simple and instead-of to compound and system; zero is Invalid.
 */
namespace Parser.Omni;

public enum TriggerType
{
    Invalid = 0,
    Compound = 1,
    InsteadOf = 2,
    Simple = 3,
    System = 4
}
