/*
 * Holds explicit decimal boundaries for one column, each starting a range that runs to the next
 * boundary, plus an optional data type.
 */
namespace Meta.Partitioning.Descriptors;

public class ExplicitDecimalPartitioning : BasePartitioningDescriptor
{
   private SimpleDataType _simpleDataType;

   public ExplicitDecimalPartitioning()
   {
   }

   /// <summary>
   /// Unlike the date descriptor, this does not check the data type. Null boundaries leave the
   /// empty default array in place.
   /// </summary>
   public ExplicitDecimalPartitioning(string? columnName, IEnumerable<decimal>? boundaries = null,
      SimpleDataType? simpleDataType = null)
   {
      if (columnName != null) ColumnNames = [columnName];
      if (boundaries != null) Boundaries = boundaries.ToArray();
      SimpleDataType = simpleDataType;
   }

   public SimpleDataType SimpleDataType
   {
      get => _simpleDataType;
      set => _simpleDataType = value;
   }

   public override PartitioningType Type => PartitioningType.ExplicitDecimal;

   // implicit limits from-to are created from the boundary and the next one
   public decimal[] Boundaries { get; set; } = [];
}
