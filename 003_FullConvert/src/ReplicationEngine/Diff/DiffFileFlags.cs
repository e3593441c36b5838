/*
 * Bit flags for difference files; values combine, so WholeRows | TargetData is 3.
 */
using System;

namespace ReplicationEngine.Diff
{
    [Flags]
    public enum DiffFileFlags
    {
        None = 0,
        WholeRows = 1,
        TargetData = 2
    }
}
