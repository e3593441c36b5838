/*
 * Immutable pair of two values with value equality: two pairs are equal when both items compare
 * equal under the default equality comparers. The hash combines both item hashes, so equal pairs
 * hash alike.
 */
using System.Diagnostics;

#pragma warning disable CS1591
internal sealed class Pair4<T1, T2>
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private readonly T1 first;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private readonly T2 second;

    [DebuggerHidden]
    public Pair4(T1 item1, T2 item2)
    {
        first = item1;
        second = item2;
    }

    public T1 First()
    {
        return first;
    }
    
    public T2 Second()
    {
        return second;
    }

    [DebuggerHidden]
    public override bool Equals(object obj)
    {
        // The same reference is equal at once; a null or differently typed argument is never
        // equal.
        return this == obj || obj is Pair4<T1, T2> tuple && System.Collections.Generic.EqualityComparer<T1>.Default.Equals(this.first, tuple.first) && System.Collections.Generic.EqualityComparer<T2>.Default.Equals(this.second, tuple.second);
    }

    [DebuggerHidden]
    public override int GetHashCode()
    {
        // Mixes the first item's hash into a fixed seed, multiplies by a constant and adds the
        // second item's hash; a null item contributes 0 through the default comparer.
        return (779190715 + System.Collections.Generic.EqualityComparer<T1>.Default.GetHashCode(first)) * -1521134295 + System.Collections.Generic.EqualityComparer<T2>.Default.GetHashCode(this.second);
    }

    [DebuggerHidden]
    public override string ToString()
    {
        // Formats both items with a format string from StringResolver; a null item formats as
        // empty text.
        return string.Format(null, StringResolver.GetString(-322504245), new object[2]
        {
            this.first?.ToString(),
            this.second?.ToString()
        });
    }
}
#pragma warning restore CS1591
