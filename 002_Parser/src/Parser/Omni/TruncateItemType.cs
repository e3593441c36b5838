/*
 * Says whether a truncate item is a range or a partition number expression; zero is Invalid.
 */
using System;

namespace Parser.Omni;

public enum TruncateItemType
{
    Invalid = 0,
    Range = 1,
    PartitionNumberExpression = 2
}
