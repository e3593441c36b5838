/*
 * Splits a numeric column's range From..To into start points spaced Slice apart, either as an
 * array or lazily through an enumerator.
 */
namespace Meta.Partitioning.Descriptors;

public class SlicedNumericPartitioning : BasePartitioningDescriptor
{
   public SlicedNumericPartitioning()
   {
   }

   public SlicedNumericPartitioning(string columnName, long from, long to, long slice)
   {
      ColumnNames = [columnName];
      From = from;
      To = to;
      Slice = slice;
   }

   public override PartitioningType Type => PartitioningType.SlicedNumeric;

   public long From { get; set; }

   public long To { get; set; }

   public long Slice
   {
      get;
      // Zero is stored as 1 so that a zero step cannot stall the loops in Slices and GetSlices.
      set => field = value == 0 ? 1 : value;
   }

   public long[] Slices()
   {
      var list = new List<long>();

      // To is included only when it lands on a step. For example, From 0, To 10 and Slice 4 give
      // 0, 4 and 8.
      for (var i = From; i <= To; i += Slice)
         list.Add(i);

      return list.ToArray();
   }

   public IEnumerator<long> GetSlices()
   {
      for (var i = From; i <= To; i += Slice)
         yield return i;
   }
}
