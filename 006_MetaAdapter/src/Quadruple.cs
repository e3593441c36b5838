/*
 * Immutable four-value holder compared by content. The constructor fixes the four readonly fields
 * and each getter returns one of them. Equals, GetHashCode and ToString each process the items in
 * the same order, one to four, so equal instances produce equal hashes and the same text.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

internal sealed class Quadruple<T0, T1, T2, T3>
{
    [DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly T0 _item1;

    [DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly T1 _item2;

    [DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly T2 _item3;

    [DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly T3 _item4;

    [DebuggerHidden]
    public Quadruple(T0 item1, T1 item2, T2 item3, T3 item4)
    {
        _item1 = item1;
        _item2 = item2;
        _item3 = item3;
        _item4 = item4;
    }

    public T0 GetItem1()
    {
        return _item1;
    }

    public T1 GetItem2()
    {
        return _item2;
    }

    public T2 GetItem3()
    {
        return _item3;
    }

    public T3 GetItem4()
    {
        return _item4;
    }

    [DebuggerHidden]
    public override bool Equals(object obj)
    {
        Quadruple<T0, T1, T2, T3> other = obj as Quadruple<T0, T1, T2, T3>;
        // Each item pair is checked in order and the chain stops at the first mismatch. A null or
        // differently typed argument gives false. Null items equal each other through the default
        // comparers.
        return this == other || (other != null && EqualityComparer<T0>.Default.Equals(_item1, other._item1) && EqualityComparer<T1>.Default.Equals(_item2, other._item2) && EqualityComparer<T2>.Default.Equals(_item3, other._item3) && EqualityComparer<T3>.Default.Equals(_item4, other._item4));
    }

    [DebuggerHidden]
    public override int GetHashCode()
    {
        // Starting from the seed, each step multiplies the running value and adds the next item's
        // hash, so order matters. Overflow wraps around under the default unchecked context, and
        // null items contribute zero.
        return (((-141509982 + EqualityComparer<T0>.Default.GetHashCode(_item1)) * -1521134295 + EqualityComparer<T1>.Default.GetHashCode(_item2)) * -1521134295 + EqualityComparer<T2>.Default.GetHashCode(_item3)) * -1521134295 + EqualityComparer<T3>.Default.GetHashCode(_item4);
    }

    [DebuggerHidden]
    public override string ToString()
    {
        string format = StringResolver.GetString(1332340901);
        // Four slots are filled in item order, each with the item's ToString result or null for a
        // null item.
        object[] array = new object[4];
        object[] array2 = array;
        int num = 0;
        T0 val = _item1;
        array2[num] = val?.ToString();
        object[] array3 = array;
        int num2 = 1;
        T1 val2 = _item2;
        array3[num2] = val2?.ToString();
        object[] array4 = array;
        int num3 = 2;
        T2 val3 = _item3;
        array4[num3] = val3?.ToString();
        object[] array5 = array;
        int num4 = 3;
        T3 val4 = _item4;
        array5[num4] = val4?.ToString();
        return string.Format(null, format, array);
    }
}
