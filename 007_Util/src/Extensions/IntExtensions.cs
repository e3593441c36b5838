/*
 * Provides int helpers: a digit count that includes the minus sign, and clamps built on Math.Max
 * and Math.Min. The two-bound Limit applies the minimum first and the maximum last, so whenever
 * min exceeds max the result is max. For example, 5.Limit(8, 3) computes Math.Max(5, 8) as 8 and
 * then Math.Min(8, 3), which is 3.
 */
namespace Util.Extensions;

/// <summary>
/// Provide commonly used extension methods for the signed int TEntity which is Int32.
/// </summary>
[DebuggerStepThrough]
public static class IntExtensions {
   /// <summary>
   /// Get the number of digits that an int32 has.
   /// </summary>
   /// <param name="item">
   /// The number whose number of digits to get.
   /// </param>
   /// <returns>
   /// The number of digits the provided int32 TEntity has, including a possible minus sign.
   /// </returns>
   public static string PluralizeUnit(this int item, string unit)
      => Helper.PluralizeUnit(item, unit);

   public static int NoOfDigits(this int item) {
      // Zero is handled separately because Log10(0) is negative infinity, which would not convert
      // to a digit count.
      if (item == 0) {
         return 1;
      }
      // The integer part of Log10 is one less than the number of digits, so positives add 1 and
      // negatives add 2 to count the minus sign. For 345, Log10 is about 2.54, which casts to 2,
      // plus 1 gives 3; -345 gives 4; 1000 has Log10 exactly 3, so the count is 4. Casting to
      // double before Math.Abs keeps int.MinValue from overflowing: -2147483648 gives 9 plus 2,
      // which is 11.
      return (int)Math.Log10(Math.Abs((double)item)) + (item > 0 ? 1 : 2);
   }

   /// <summary>
   /// Returns the specified comparison value, but never smaller than the specified minimum.
   /// <example>
   /// This example demonstrates how to use this method.
   /// <code>
   /// var number = 2.AtLeast( 3 );  // number is 3
   /// number = 2.AtLeast( 1 );      // number is 2
   /// </code>
   /// </example>
   /// </summary>
   /// <param name="item">
   /// The value to use when it is not smaller than a given minimum.
   /// </param>
   /// <param name="min">
   /// The minimum to which the method should compare.
   /// </param>
   /// <returns>
   /// <paramref name="min"/> when item is smaller than it, otherwise <paramref name="item"/>.
   /// </returns>
   public static int AtLeast(this int item, int min)
      => Math.Max(item, min);
   /// <summary>
   /// Returns the specified comparison value, but never greater than the specified maximum.
   /// <example>
   /// This example demonstrates how to use this method.
   /// <code>
   /// var number = 3.Limit( 2 );  // number is 2
   /// number = 1.Limit( 2 );      // number is 1
   /// </code>
   /// </example>
   /// </summary>
   /// <param name="item">
   /// The value to use when it is not greater than a given maximum.
   /// </param>
   /// <param name="max">
   /// The maximum to which the method should compare.
   /// </param>
   /// <returns>
   /// <paramref name="max"/> when item is greater than it, otherwise <paramref name="item"/>.
   /// </returns>
   public static int Limit(this int item, int max)
      => Math.Min(item, max);
   /// <summary>
   /// Returns the specified comparison value, but never greater than the specified maximum and never smaller than the specified minimum.
   /// <example>
   /// This example demonstrates how to use this method.
   /// <code>
   /// var number = 3.Limit( 2, 2 );  // number is 2
   /// number = 1.Limit( 2, 2 );      // number is 2
   /// number = 3.Limit( 1, 2 );      // number is 2
   /// number = 1.Limit( 1, 2 );      // number is 1
   /// </code>
   /// </example>
   /// </summary>
   /// <param name="item">
   /// The value to use when it is not greater than a given maximum and it is not smaller than the specified minimum.
   /// </param>
   /// <param name="min">
   /// The minimum to which the method should compare.
   /// </param>
   /// <param name="max">
   /// The maximum to which the method should compare.
   /// </param>
   /// <returns>
   /// <paramref name="max"/> when item is greater than it, <paramref name="min"/> when item is smaller than it, otherwise <paramref name="item"/>.
   /// </returns>
   public static int Limit(this int item, int min, int max)
      => Math.Min(Math.Max(item, min), max);
}
