/*
 * Immutable pair whose identity is its contents. The constructor sets both readonly fields and the
 * getters read them. Equals compares the items with the default comparers, GetHashCode mixes their
 * hashes, and ToString fills a looked-up format string with both items' text.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

internal sealed class Pair3<T0, T1>
{
    [DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly T0 _item1;

    [DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly T1 _item2;

    [DebuggerHidden]
    public Pair3(T0 item1, T1 item2)
    {
        _item1 = item1;
        _item2 = item2;
    }

    public T0 GetItem1()
    {
        return _item1;
    }

    public T1 GetItem2()
    {
        return _item2;
    }

    [DebuggerHidden]
    public override bool Equals(object obj)
    {
        Pair3<T0, T1> other = obj as Pair3<T0, T1>;
        // Same reference gives true; a null or foreign-typed argument gives false; otherwise both
        // items must be equal.
        return this == other || (other != null && EqualityComparer<T0>.Default.Equals(_item1, other._item1) && EqualityComparer<T1>.Default.Equals(_item2, other._item2));
    }

    [DebuggerHidden]
    public override int GetHashCode()
    {
        return (527015525 + EqualityComparer<T0>.Default.GetHashCode(_item1)) * -1521134295 + EqualityComparer<T1>.Default.GetHashCode(_item2);
    }

    [DebuggerHidden]
    public override string ToString()
    {
        string format = StringResolver.GetString(1332341507);
        object[] array = new object[2];
        object[] array2 = array;
        int num = 0;
        T0 val = _item1;
        // Written as an explicit null check, this matches the other holders' ?. form: a null item
        // yields a null argument, printed empty.
        array2[num] = val != null ? val.ToString() : null;
        object[] array3 = array;
        int num2 = 1;
        T1 val2 = _item2;
        array3[num2] = val2 != null ? val2.ToString() : null;
        return string.Format(null, format, array);
    }
}
