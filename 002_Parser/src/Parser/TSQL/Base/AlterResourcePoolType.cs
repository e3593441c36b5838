/*
 * Lists the resource pool settings: affinity, then paired minimum and maximum limits for CPU,
 * memory and I/O per volume, plus a CPU cap; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterResourcePoolType
{
    Invalid = 0,
    Affinity = 1,
    CapCpuPercent = 2,
    MaxCpuPercent = 3,
    MaxIopsPerVolume = 4,
    MaxMemoryPercent = 5,
    MinCpuPercent = 6,
    MinIopsPerVolume = 7,
    MinMemoryPercent = 8
}
