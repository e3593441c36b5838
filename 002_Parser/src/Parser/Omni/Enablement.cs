/*
 * An ENABLE / DISABLE setting of a materialized view option; Invalid when not given.
 */
namespace Parser.Omni;

public enum Enablement
{
    Invalid,
    Enable,
    Disable,
}
