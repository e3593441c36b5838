/*
 * Provides long helpers: the same digit count as the int version, plus comparisons against a
 * nullable reference value. Min and Max treat a missing item as absent and return compareValue, so
 * Min(null, 5) is 5. MinNullable and MaxNullable keep the null instead, so MinNullable(null, 5) is
 * null. NullIfLessThan returns null only for a present value below compareValue: 3 against 5 gives
 * null, 7 gives 7, and null stays null.
 */
namespace Util.Extensions;

/// <summary>
/// Provide commonly used extension methods for the signed int TEntity which is Int64.
/// </summary>
[DebuggerStepThrough]
public static class LongExtensions {
   /// <summary>
   /// Get the number of digits that an int64 has.
   /// </summary>
   /// <param name="item">
   /// The number whose number of digits to get.
   /// </param>
   /// <returns>
   /// The number of digits the provided int64 TEntity has, including a possible minus sign.
   /// </returns>
   public static int NoOfDigits(this long item) {
      // Zero is handled separately and has a single digit.
      if (item == 0) {
         return 1;
      }
      // Each division by 10 counts one more digit, with one more added for a minus sign. For
      // example, 1234567890123 gives 1 plus 12 divisions, which is 13. Integer division avoids
      // both floating-point rounding and the OverflowException Math.Abs raises for long.MinValue.
      int digits = item > 0 ? 1 : 2;
      for (long rest = item / 10; rest != 0; rest /= 10) {
         digits++;
      }
      return digits;
   }

   /// <summary>
   /// Returns the smallest value between the reference value and the comparison value.
   /// </summary>
   /// <param name="item">
   /// The reference value.
   /// </param>
   /// <param name="compareValue">
   /// The value to compare against.
   /// </param>
   /// <returns>
   /// <paramref name="compareValue"/> when item is smaller than it, otherwise <paramref name="item" />.
   /// </returns>
   public static long Min(this long? item, long compareValue)
      => item.HasValue == false ? compareValue : Math.Min(item.Value, compareValue);

   /// <summary>
   /// Returns the largest value between the reference value and the comparison value.
   /// </summary>
   /// <param name="item">
   /// The reference value.
   /// </param>
   /// <param name="compareValue">
   /// The value to compare against.
   /// </param>
   /// <returns>
   /// <paramref name="compareValue"/> when item is greater than it, otherwise <paramref name="item"/>.
   /// </returns>
   public static long Max(this long? item, long compareValue)
      => item.HasValue == false ? compareValue : Math.Max(item.Value, compareValue);

   /// <summary>
   /// Returns the smallest value between the reference value and the comparison value and return the result as nullable value type.
   /// </summary>
   /// <param name="item">
   /// The reference value.
   /// </param>
   /// <param name="compareValue">
   /// The value to compare against.
   /// </param>
   /// <returns>
   /// <paramref name="compareValue"/> when item is smaller than it, otherwise <paramref name="item"/>.
   /// </returns>
   public static long? MinNullable(this long? item, long compareValue)
      => item.HasValue == false ? null : Math.Min(item.Value, compareValue);

   /// <summary>
   /// Returns the largest value between the reference value and the comparison value and return the result as nullable value type.
   /// </summary>
   /// <param name="item">
   /// The reference value.
   /// </param>
   /// <param name="compareValue">
   /// The value to compare against.
   /// </param>
   /// <returns>
   /// <paramref name="compareValue"/> when item is greater than it, otherwise <paramref name="item"/>.
   /// </returns>
   public static long? MaxNullable(this long? item, long compareValue)
      => item.HasValue == false ? null : Math.Max(item.Value, compareValue);

   /// <summary>
   /// Returns null when the reference value is smaller than the provided value otherwise reference value.
   /// </summary>
   /// <param name="item">
   /// The reference value.
   /// </param>
   /// <param name="compareValue">
   /// The value to compare against.
   /// </param>
   /// <returns>
   /// null when item is smaller than it, otherwise <paramref name="item"/>.
   /// </returns>
   public static long? NullIfLessThan(this long? item, long compareValue)
      => item is { } val && val < compareValue ? null : item;
}
