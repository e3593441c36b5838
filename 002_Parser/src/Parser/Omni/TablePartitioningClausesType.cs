/*
 * Lists the partitioning methods a table partitioning clause can name; zero is Invalid, the
 * default value.
 */
using System;

namespace Parser.Omni;

public enum TablePartitioningClausesType
{
    Invalid = 0,
    ConsistentHash = 1,
    Hash = 2,
    List = 3,
    PartitionSetByList = 4,
    PartitionSetByRange = 5,
    Range = 6,
    Reference = 7,
    System = 8
}
