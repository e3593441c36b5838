/*
 * Lists the index actions, from rebuilding partitions to pausing, resuming or aborting; the enum
 * is internal and zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterIndexType
{
    Invalid = 0,
    Abort = 1,
    Disable = 2,
    Pause = 3,
    RebuildPartition = 4,
    Reorganize = 5,
    Resume = 6,
    SetOption = 7,
    XmlNamespaces = 8
}
