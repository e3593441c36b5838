/*
 * Marks a table as unpartitioned, so it carries no columns or boundaries.
 */
namespace Meta.Partitioning.Descriptors;

public class NoPartitioning : BasePartitioningDescriptor
{
   public NoPartitioning()
   {
   }

   public override PartitioningType Type => PartitioningType.None;
}
