/*
 * Options for altering a constraint, covering the enforcement, trust and query-optimization
 * switches.
 */
namespace Parser.Db2;

internal enum ConstraintAlterationItemType
{
    Invalid,
    DisableQueryOptimization,
    EnableQueryOptimization,
    Enforced,
    NotEnforced,
    NotEnforcedNotTrusted,
    NotEnforcedTrusted
}
