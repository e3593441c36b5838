/*
 * Changes an alter-column can make to an identity's restart, cache, cycle, bounds, increment and
 * ordering.
 */
namespace Parser.Db2;

internal enum IdentityAlterationType
{
    Invalid,
    Restart,
    RestartWith,
    SetCache,
    SetCycle,
    SetIncrementBy,
    SetMaxValue,
    SetMinValue,
    SetNoCache,
    SetNoCycle,
    SetNoMaxValue,
    SetNoMinValue,
    SetNoOrder,
    SetOrder
}
