/*
 * Records a partition's number with its row count and byte size, both nullable.
 */
namespace Meta.Partitioning;

public record PartitionSize(int Partition, long? Records, long? Bytes);
