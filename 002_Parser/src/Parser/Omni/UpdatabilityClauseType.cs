/*
 * Gives FOR READ ONLY or FOR UPDATE; there is no Invalid member, so the default value is
 * ForReadOnly.
 */
namespace Parser.Omni;

public enum UpdatabilityClauseType
{
    ForReadOnly = 0,
    ForUpdate = 1
}
