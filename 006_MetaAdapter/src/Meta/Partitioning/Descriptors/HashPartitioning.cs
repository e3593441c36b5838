/*
 * Marks hash partitioning over one or more columns, which the constructor copies into ColumnNames.
 */
namespace Meta.Partitioning.Descriptors;

public class HashPartitioning : BasePartitioningDescriptor
{
   public HashPartitioning()
   {
   }

   public HashPartitioning(IEnumerable<string> columnNames) => ColumnNames = columnNames.ToArray();

   public override PartitioningType Type => PartitioningType.Hash;
}
