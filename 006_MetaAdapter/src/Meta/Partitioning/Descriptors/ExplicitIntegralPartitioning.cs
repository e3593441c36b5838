/*
 * Holds explicit whole-number boundaries for one column, reported as the ExplicitNumeric
 * partitioning type.
 */
namespace Meta.Partitioning.Descriptors;

public class ExplicitIntegralPartitioning : BasePartitioningDescriptor
{
   public ExplicitIntegralPartitioning()
   {
   }

   /// <summary>
   /// A null column name leaves ColumnNames unset here, and null values give an empty boundary
   /// array.
   /// </summary>
   public ExplicitIntegralPartitioning(string? columnName, IEnumerable<long>? values = null)
   {
      if (columnName != null) ColumnNames = [columnName];
      Boundaries = values?.ToArray() ?? [];
   }

   public override PartitioningType Type => PartitioningType.ExplicitNumeric;

   /// <summary>
   /// Limits are inclusive of this value given in Boundaries
   /// i.e. value given here is equal or larger (but smaller than the next boundary)
   /// </summary>
   public long[] Boundaries { get; set; } = [];
}
