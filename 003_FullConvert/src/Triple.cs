/*
 * Holds three values of independent types in readonly fields, which the constructor sets once and
 * three getters read. Equality compares the values pairwise with each type's default comparer, and
 * the hash combines them in the same order. ToString renders them as "< a, b, c >", where a null
 * value prints as nothing between its separators.
 */
using System.Collections.Generic;
using System.Diagnostics;

internal sealed class Triple<T0, T1, T2>
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private readonly T0 first;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private readonly T1 second;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private readonly T2 third;

    [DebuggerHidden]
    public Triple(T0 first, T1 second, T2 third)
    {
        this.first = first;
        this.second = second;
        this.third = third;
    }

    public T0 GetFirst() => first;

    public T1 GetSecond() => second;

    public T2 GetThird() => third;

    [DebuggerHidden]
    public override bool Equals(object? obj)
    {
        var tuple = obj as Triple<T0, T1, T2>;
        return (object?)this == (object?)tuple || tuple is not null && EqualityComparer<T0>.Default.Equals(first, tuple.first) && EqualityComparer<T1>.Default.Equals(second, tuple.second) && EqualityComparer<T2>.Default.Equals(third, tuple.third);
    }

    [DebuggerHidden]
    public override int GetHashCode() => ((-414144312 + EqualityComparer<T0>.Default.GetHashCode(first)) * -1521134295 + EqualityComparer<T1>.Default.GetHashCode(second)) * -1521134295 + EqualityComparer<T2>.Default.GetHashCode(third);

    [DebuggerHidden]
    public override string ToString() => $"< {first?.ToString()}, {second?.ToString()}, {third?.ToString()} >";
}
