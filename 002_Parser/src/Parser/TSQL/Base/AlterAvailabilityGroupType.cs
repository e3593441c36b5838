/*
 * Lists the actions an availability group change can take, from adding databases, listeners and
 * replicas to failover and join. Join and JoinAvailabilityGroup are distinct values; zero is
 * Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterAvailabilityGroupType
{
    Invalid = 0,
    AddDatabase = 1,
    AddListener = 2,
    AddReplica = 3,
    DenyCreateAnyDatabase = 4,
    Failover = 5,
    ForceFailoverAllowDataLoss = 6,
    GrantCreateAnyDatabase = 7,
    Join = 8,
    JoinAvailabilityGroup = 9,
    ModifyAvailabilityGroup = 10,
    ModifyListener = 11,
    ModifyReplica = 12,
    Offline = 13,
    RemoveDatabase = 14,
    RemoveListener = 15,
    RemoveReplica = 16,
    RestartListener = 17,
    Set = 18
}
