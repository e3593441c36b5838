/*
 * Describes date-based partitioning of a single column. The constructor rejects column types that
 * are not date types and stores the boundaries. Slice expands the span from the first to the last
 * boundary into evenly stepped start points.
 */
using Meta.Extensions;

namespace Meta.Partitioning.Descriptors;

public class DatePartitioning : BasePartitioningDescriptor
{
   private SimpleDataType _simpleDataType;

   public DatePartitioning()
   {
   }

   /// <summary>
   /// Throws ArgumentException unless the type is a date/time type. A null column name leaves
   /// ColumnNames unset here, and null boundaries become an empty array.
   /// </summary>
   public DatePartitioning(string? columnName, SimpleDataType simpleDataType, IEnumerable<DateTime>? boundaries = null)
   {
      if (!simpleDataType.Type.IsDateTime())
         throw new ArgumentException(
            $"{StringResolver.GetString(1332257093)}{simpleDataType.Type}{StringResolver.GetString(1332257105)}");

      if (columnName != null) ColumnNames = [columnName];

      SimpleDataType = simpleDataType;
      Boundaries = boundaries?.ToArray() ?? [];
   }

   public override PartitioningType Type => PartitioningType.Date;

   // implicit limits from-to are created from the boundary and the next one

   public DateTime[] Boundaries { get; set; } = [];

   public SimpleDataType SimpleDataType
   {
      get => _simpleDataType;
      set => _simpleDataType = value;
   }

   /// <summary>
   /// Only the first and last boundaries are used, and inner ones are ignored. For example,
   /// boundaries 1 Jan and 3 Jan with Day give 1 Jan, 2 Jan and 3 Jan. An unlisted period throws
   /// SwitchExpressionException.
   /// </summary>
   public DateTime[] Slice(PartitioningTimePeriod period)
   {
      if (Boundaries.Length == 0)
         return [];

      var result = new List<DateTime>();
      var start = Boundaries[0];
      // this will use the last value as the from-bound
      while (start <= Boundaries.Last())
      {
         result.Add(start);

         DateTime newValue = period switch
         {
            PartitioningTimePeriod.Minute => start.AddMinutes(1),
            PartitioningTimePeriod.Hour => start.AddHours(1),
            PartitioningTimePeriod.Day => start.AddDays(1),
            PartitioningTimePeriod.Month => start.AddMonths(1),
            PartitioningTimePeriod.Year => start.AddYears(1),
            _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(period)
         };

         start = newValue;
      }

      return result.ToArray();
   }
}
