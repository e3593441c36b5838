/*
 * Common contract for partitioning descriptors: the partitioning kind, the columns it applies to,
 * optional definition text and the IsRight flag used for child tables.
 */
namespace Meta.Partitioning;

public interface IPartitioningDescriptor
{
   PartitioningType Type { get; }
   string[]? ColumnNames { get; set; }

   /// <summary>
   /// when ColumnNames are null and there is more than one table, this is used to specify if the partition is right for one of the tables.
   /// It is primarilly used in materializing child tables that have different relations
   /// </summary>
   bool IsRight { get; set; }

   string? Definition { get; set; }

   /// <summary>
   /// Default member that picks one of two fixed descriptions from the current IsRight value.
   /// </summary>
   public string BaseIsRightDescription => IsRight
      ? " IF/WHEN this Table exists THEN it is to be considered to be partitioned like the parent"
      : " IF/WHEN this Table exists THEN it is to be considered no longer to be partitioned as here";
}
