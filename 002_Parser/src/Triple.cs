/*
 * An immutable three-value holder with value equality. Equals and GetHashCode both use the default
 * comparer for each element, so equal triples hash alike. ToString formats the three values
 * through a resolved format string.
 */
using System;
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
  public Triple(T0 name, T1 owner, T2 part)
  {
    first = name;
    second = owner;
    third = part;
  }

  public T0 GetFirst() => first;

  public T1 GetSecond() => second;

  public T2 GetThird() => third;

  [DebuggerHidden]
  public override bool Equals(object obj)
  {
    // The same reference returns true at once. Otherwise the other object must be a Triple with
    // the same type arguments and all three parts equal, with null comparing equal to null.
    if ((object) this == obj)
      return true;
    return obj is Triple<T0, T1, T2> other && EqualityComparer<T0>.Default.Equals(first, other.first) && EqualityComparer<T1>.Default.Equals(second, other.second) && EqualityComparer<T2>.Default.Equals(third, other.third);
  }

  [DebuggerHidden]
  public override int GetHashCode()
  {
    // This is an order-sensitive mix: each step multiplies the running value and adds the next
    // part's hash. As a result (a, b, c) and (b, a, c) usually hash differently.
    return ((1525965295 + EqualityComparer<T0>.Default.GetHashCode(first)) * -1521134295 + EqualityComparer<T1>.Default.GetHashCode(second)) * -1521134295 + EqualityComparer<T2>.Default.GetHashCode(third);
  }

  [DebuggerHidden]
  public override string ToString()
  {
    string format = StringResolver.GetString(-322504365);
    object[] objArray = new object[3];
    T0 firstValue = this.first;
    // A null part becomes a null argument, which string.Format renders as empty text.
    objArray[0] = firstValue?.ToString();
    T1 secondValue = this.second;
    objArray[1] = secondValue?.ToString();
    T2 thirdValue = this.third;
    objArray[2] = thirdValue?.ToString();
    // A null format provider makes string.Format use the current culture.
    return string.Format((IFormatProvider) null, format, objArray);
  }
}
