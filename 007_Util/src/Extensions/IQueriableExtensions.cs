/*
 * Adds Where variants that decide from a flag or a comparison value whether to filter at all, so
 * each step of a query chain can be applied conditionally. The IQueryable overloads take
 * expression trees, which the query's own provider can still translate, while the IEnumerable
 * overloads take delegates and filter in memory. Every method does one of three things: returns
 * its input unchanged, adds a single Where, or, in WhereAndTrue, swaps the input for an empty
 * sequence. DebuggerStepThrough makes the debugger step over these bodies.
 */
using System.Diagnostics;
using System.Linq.Expressions;

namespace Util.Extensions;

/// <summary>
/// Provide conditional filtering extension methods for <see cref="IQueryable{T}"/> and <see cref="IEnumerable{T}"/>.
/// </summary>
[DebuggerStepThrough]
public static class IQueriableExtensions {
   /// <summary>
   /// Applies the predicate only when the comparison value is not null.
   /// </summary>
   /// <typeparam name="T">The type of the elements.</typeparam>
   /// <param name="query">The query to filter.</param>
   /// <param name="predicate">The filter to apply.</param>
   /// <param name="comparison">The value which decides whether the filter is applied.</param>
   /// <returns>The filtered query, or the unchanged query when <paramref name="comparison"/> is null.</returns>
   public static IQueryable<T> WhereOrNull<T>(this IQueryable<T> query, Expression<Func<T, bool>> predicate, object? comparison) {
      // Any non-null value turns the filter on, including boxed values such as 0, false or an
      // empty string; only null leaves the query as it was.
      if (comparison != null)
         query = query.Where(predicate);
      // Reassigning the local only changes what is returned; Where never alters the caller's
      // query, so the result must be used.
      return query;
   }

   /// <summary>
   /// Applies the predicate only when the comparison string has content.
   /// </summary>
   /// <typeparam name="T">The type of the elements.</typeparam>
   /// <param name="query">The query to filter.</param>
   /// <param name="predicate">The filter to apply.</param>
   /// <param name="comparison">The string which decides whether the filter is applied.</param>
   /// <returns>The filtered query, or the unchanged query when <paramref name="comparison"/> is null, empty or whitespace.</returns>
   public static IQueryable<T> WhereOrNullOrWhitespace<T>(this IQueryable<T> query, Expression<Func<T, bool>> predicate, string? comparison) {
      // HasContent decides. Per the summary, null, empty and whitespace strings skip the filter,
      // so a value holding only spaces filters nothing.
      if (comparison.HasContent())
         query = query.Where(predicate);
      return query;
   }

   /// <summary>
   /// Applies the predicate unless the filter is disabled.
   /// </summary>
   /// <typeparam name="T">The type of the elements.</typeparam>
   /// <param name="query">The query to filter.</param>
   /// <param name="predicate">The filter to apply.</param>
   /// <param name="disableFilter">When true, the query is returned unchanged.</param>
   /// <returns>The filtered or unchanged query.</returns>
   public static IQueryable<T> WhereOrTrue<T>(this IQueryable<T> query, Expression<Func<T, bool>> predicate, bool disableFilter) {
      // The flag is inverted, so true means no filter: WhereOrTrue(q, p, false) filters, while
      // WhereOrTrue(q, p, true) returns q.
      if (!disableFilter)
         query = query.Where(predicate);
      return query;
   }

   /// <summary>
   /// Applies the predicate unless the filter is disabled.
   /// </summary>
   /// <typeparam name="T">The type of the elements.</typeparam>
   /// <param name="query">The sequence to filter.</param>
   /// <param name="predicate">The filter to apply.</param>
   /// <param name="disableFilter">When true, the sequence is returned unchanged.</param>
   /// <returns>The filtered or unchanged sequence.</returns>
   public static IEnumerable<T> WhereOrTrue<T>(this IEnumerable<T> query, Func<T, bool> predicate, bool disableFilter) {
      // Calls on a value typed as IEnumerable bind to this overload, and the delegate runs in
      // memory over the already materialised elements.
      if (!disableFilter)
         query = query.Where(predicate);
      return query;
   }

   /// <summary>
   /// Applies the predicate only when filtering is requested.
   /// </summary>
   /// <typeparam name="T">The type of the elements.</typeparam>
   /// <param name="query">The query to filter.</param>
   /// <param name="predicate">The filter to apply.</param>
   /// <param name="shouldFilter">When true, the filter is applied.</param>
   /// <returns>The filtered or unchanged query.</returns>
   public static IQueryable<T> WhereOrFalse<T>(this IQueryable<T> query, Expression<Func<T, bool>> predicate, bool shouldFilter) {
      // This has the opposite sense to WhereOrTrue: true applies the filter, and false returns
      // query unchanged.
      if (shouldFilter)
         query = query.Where(predicate);
      return query;
   }

   /// <summary>
   /// Applies the predicate only when filtering is requested.
   /// </summary>
   /// <typeparam name="T">The type of the elements.</typeparam>
   /// <param name="query">The sequence to filter.</param>
   /// <param name="predicate">The filter to apply.</param>
   /// <param name="shouldFilter">When true, the filter is applied.</param>
   /// <returns>The filtered or unchanged sequence.</returns>
   public static IEnumerable<T> WhereOrFalse<T>(this IEnumerable<T> query, Func<T, bool> predicate, bool shouldFilter) {
      // Same rule as the IQueryable WhereOrFalse, applied in memory with a delegate.
      if (shouldFilter)
         query = query.Where(predicate);
      return query;
   }

   /// <summary>
   /// Applies the predicate when the condition is true, otherwise returns an empty query.
   /// </summary>
   /// <typeparam name="T">The type of the elements.</typeparam>
   /// <param name="query">The query to filter.</param>
   /// <param name="predicate">The filter to apply.</param>
   /// <param name="trueCondition">When false, no element is returned.</param>
   /// <returns>The filtered query, or an empty query.</returns>
   public static IQueryable<T> WhereAndTrue<T>(this IQueryable<T> query, Expression<Func<T, bool>> predicate, bool trueCondition) {
      // A false condition discards query entirely and returns a new in-memory empty queryable.
      // Later operators then run against an empty sequence through the in-memory provider, not
      // through query's own provider.
      if (!trueCondition)
         return Enumerable.Empty<T>().AsQueryable();
      // When the condition is true this is a plain Where. It differs from WhereOrFalse only in the
      // false case, which yields nothing instead of everything.
      return query.Where(predicate);
   }

   /// <summary>
   /// Applies the predicate when the condition is true, otherwise returns an empty sequence.
   /// </summary>
   /// <typeparam name="T">The type of the elements.</typeparam>
   /// <param name="query">The sequence to filter.</param>
   /// <param name="predicate">The filter to apply.</param>
   /// <param name="trueCondition">When false, no element is returned.</param>
   /// <returns>The filtered sequence, or an empty sequence.</returns>
   public static IEnumerable<T> WhereAndTrue<T>(this IEnumerable<T> query, Func<T, bool> predicate, bool trueCondition) {
      // Array.Empty returns one shared empty array per T, so the false case allocates nothing.
      if (!trueCondition)
         return Array.Empty<T>();
      return query.Where(predicate);
   }
}
