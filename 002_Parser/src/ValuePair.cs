/*
 * Two-value holder with value equality; both items are set once in the constructor and exposed
 * through GetFirst and GetSecond. Equality and hashing combine the default comparers for each type
 * argument, so two pairs with equal items compare equal and hash alike.
 */
#pragma warning disable CS1591

using Parser.TSQL;

/// <summary>Key/value pair.</summary>
internal sealed class ValuePair<T0, T1>
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="item1">Value 1</param>
    /// <param name="item2">Value 2</param>
    [System.Diagnostics.DebuggerHidden]
    public ValuePair(T0 item1, T1 item2)
    {
        this._item1 = item1;
        this._item2 = item2;
    }

    #endregion

    #region Methods

    public T0 GetFirst()
    {
        return _item1;
    }

    public T1 GetSecond()
    {
        return _item2;
    }

    [System.Diagnostics.DebuggerHidden]
    public override bool Equals(object obj)
    {
        // Reference equality returns early. Otherwise the other object must be a pair with exactly
        // the same type arguments, and its items are compared using their default comparers, which
        // treat two nulls as equal.
        return this == obj || obj is ValuePair<T0, T1> tuple &&
               System.Collections.Generic.EqualityComparer<T0>.Default.Equals(_item1, tuple._item1) &&
               System.Collections.Generic.EqualityComparer<T1>.Default.Equals(_item2, tuple._item2);
    }

    [System.Diagnostics.DebuggerHidden]
    public override int GetHashCode()
    {
        var hashCode = 1283550229 + System.Collections.Generic.EqualityComparer<T0>.Default.GetHashCode(_item1);
        hashCode = hashCode * -1521134295 + System.Collections.Generic.EqualityComparer<T1>.Default.GetHashCode(_item2);
        return hashCode;
    }

    [System.Diagnostics.DebuggerHidden]
    public override string ToString()
    {
        // A null item is passed to the format as null, which string.Format renders as empty text.
        return string.Format(null, StringResolver.GetString(-322504516), new object[] { _item1 != null ? _item1.ToString() : null, _item2 != null ? _item2.ToString() : null });
    }

    #endregion

    #region Fields

    /// <summary>Item 1</summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly T0 _item1;

    /// <summary>Item 2</summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private readonly T1 _item2;

    #endregion
}
