/*
 * Lists the resource governor forms, from reconfigure and disable to classifier and I/O settings;
 * zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterResourceGovernorType
{
    Invalid = 0,
    Disable = 1,
    Reconfigure = 2,
    ResetStatistics = 3,
    WithClassifierFunction = 4,
    WithMaxOutstandingIoPerVolume = 5
}
