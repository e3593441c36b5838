/*
 * A read-only list over an array, which MicrosoftInteractiveAuth.ActiveAccounts returns (and the
 * parser's transformations hand to AddRange): it reads the array it wraps and offers no way to change it.
 */
using System.Collections;
using System.Collections.Generic;

public sealed class ReadOnlyArrayWrapper<T> : IReadOnlyList<T>
{
    private readonly T[] _items;

    public ReadOnlyArrayWrapper(T[] items) => _items = items;

    public int Count => _items.Length;

    public T this[int index] => _items[index];

    public IEnumerator<T> GetEnumerator() => ((IEnumerable<T>)_items).GetEnumerator();

    IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
}
