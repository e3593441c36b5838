/*
 * Says whether a partition function change splits or merges a range; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterPartitionFunctionType
{
    Invalid = 0,
    MergeRange = 1,
    SplitRange = 2
}
