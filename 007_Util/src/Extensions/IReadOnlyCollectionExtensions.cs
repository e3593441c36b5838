namespace Util.Extensions;

/// <summary>
/// Extensions methods for IReadOnlyCollection.
/// </summary>
public static class IReadOnlyCollectionExtensions {
   /// <summary>
   /// Check whether the collection is null or empty.
   /// </summary>
   /// <typeparam name="T">TEntity type of the collection.</typeparam>
   /// <param name="items">IReadOnlyCollection provided by the user.</param>
   /// <returns>true if the input is Null or Empty otherwise false.</returns>
   public static bool IsNullOrEmpty<T>(this IReadOnlyCollection<T> items)
      => !(items != null && items.Count != 0);
}
