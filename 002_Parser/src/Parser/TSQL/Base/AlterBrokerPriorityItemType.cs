/*
 * Lists the items a broker priority change can set: contract, the local and remote services, and
 * the priority level.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterBrokerPriorityItemType
{
    Invalid = 0,
    ContractName = 1,
    LocalServiceName = 2,
    PriorityLevel = 3,
    RemoteServiceName = 4
}
