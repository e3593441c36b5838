/*
 * Appends items to a list that may be null, creating the list when needed; the params overload
 * only forwards its array to AddRangeSimple. HasItems is true only for a non-null list with at
 * least one element.
 */
using System.Runtime.CompilerServices;

namespace Util.Extensions;

/// <summary>
/// Provide extension methods for System.Collections.Generic.List{T} type.
/// </summary>
[DebuggerStepThrough]
public static class ListExtensions {

   /// <summary>
   /// Adds the elements provided by the user to the end of the current list if it exists otherwise create a list first and adds the elements and return the created list.
   /// </summary>
   /// <typeparam name="T">The type of elements of the list.</typeparam>
   /// <param name="items">The list to which the elements provided by the user will be added.</param>
   /// <param name="addItems">List of items to add.</param>
   /// <returns>A list of elements of type T.</returns>
   public static List<T> AddRange<T>(this List<T> items, params T[] addItems)
      => AddRangeSimple(items, addItems);

   /// <summary>
   /// Adds the elements provided by the user to the end of the current list if it exists otherwise create a list first and adds the elements and return the created list.
   /// </summary>
   /// <typeparam name="T">The type of elements of the list.</typeparam>
   /// <param name="items">The list to which the elements provided by the user will be added.</param>
   /// <param name="addItems">List of items to add.</param>
   /// <returns>A list of elements of type T.</returns>
   public static List<T> AddRangeSimple<T>(this List<T>? items, IEnumerable<T>? addItems) {
      // A null list is replaced by a new empty one, so the caller must keep the returned list; the
      // caller's own null variable is not updated.
      items ??= [];
      // A null addItems adds nothing, and the list, possibly newly created, is still returned.
      if (addItems != null)
         items.AddRange(addItems);
      return items;
   }

   /// <summary>
   /// Performs a null check and verifies if the input list has any items or not.
   /// </summary>
   /// <typeparam name="T">The TEntity of elements of the list.</typeparam>
   /// <param name="items">List of elements to check.</param>
   /// <returns>True if the list is not null and has at least one element otherwise false.</returns>
   [MethodImpl(MethodImplOptions.AggressiveInlining)]
   public static bool HasItems<T>(this List<T>? items)
      => items is { Count: > 0 };
}
