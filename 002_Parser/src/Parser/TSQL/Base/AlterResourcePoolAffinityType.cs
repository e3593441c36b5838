/*
 * Lists the affinity forms for a resource pool: auto scheduler, scheduler ranges or NUMA ranges.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterResourcePoolAffinityType
{
    Invalid = 0,
    AutoScheduler = 1,
    NumaRanges = 2,
    SchedulerRanges = 3
}
