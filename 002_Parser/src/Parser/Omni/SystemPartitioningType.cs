/*
 * Says whether system partitioning is given by descriptors or by partitions; zero is Invalid.
 */
namespace Parser.Omni;

public enum SystemPartitioningType
{
    Invalid = 0,
    Descriptors = 1,
    Partitions = 2
}
