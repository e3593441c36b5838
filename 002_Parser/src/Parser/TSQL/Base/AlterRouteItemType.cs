/*
 * Lists the route settings a route change can alter, including address and mirror address; zero is
 * Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterRouteItemType
{
    Invalid = 0,
    Address = 1,
    BrokerInstance = 2,
    Lifetime = 3,
    MirrorAddress = 4,
    ServiceName = 5
}
