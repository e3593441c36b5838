/*
 * Holds explicit string boundaries for one column, each starting a range that ends at the next
 * boundary.
 */
namespace Meta.Partitioning.Descriptors;

public class ExplicitStringPartitioning : BasePartitioningDescriptor
{
   public ExplicitStringPartitioning()
   {
   }

   /// <summary>
   /// The column name is required and is stored as given, without a null check.
   /// </summary>
   public ExplicitStringPartitioning(string columnName, IEnumerable<string>? boundaries = null)
   {
      ColumnNames = [columnName];
      Boundaries = boundaries?.ToArray() ?? [];
   }

   public override PartitioningType Type => PartitioningType.ExplicitString;

   // implicit limits from-to are created from the boundary and the next one

   public string[] Boundaries { get; set; } = [];
}
