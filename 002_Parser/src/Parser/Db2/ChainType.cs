/*
 * Chaining option of a statement, where the zero value None is the default.
 */
namespace Parser.Db2;

internal enum ChainType
{
    None,
    AndChain,
    AndNoChain
}
