/*
 * Element-wise equality of two sequences that may be null, which TableModel compares
 * its column lists with: two nulls are equal, a null and a sequence are not.
 */
namespace MetaAdapter.Base.Model;

internal static class SequenceEquality
{
    public static bool SequenceEquals<T>(IEnumerable<T>? a, IEnumerable<T>? b) =>
        ReferenceEquals(a, b) || (a != null && b != null && a.SequenceEqual(b));
}
