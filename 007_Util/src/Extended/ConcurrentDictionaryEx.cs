/*
 * Keeps values in a thread-safe dictionary whose key is computed from each value by the selector
 * given at construction. AddOrUpdate and Remove(TVal) run the selector on the item, so adding and
 * removing the same item reach the same entry.
 */
using System.Collections.Concurrent;
using Util;

namespace Util.Extended;

/// <summary>
/// Class to help with storing concurrent records that need access to a key and the item stored.
/// </summary>
/// <typeparam name="TKey">The key type</typeparam>
/// <typeparam name="TVal">The value type</typeparam>
public class ConcurrentDictionaryEx<TKey, TVal> : ConcurrentDictionary<TKey, TVal>
{
	/// <summary>
	/// A delegate to the key selector
	/// </summary>
	private Func<TVal, TKey> _keySelector;

	/// <summary>
	/// Construct the ConcurrentDictionaryEx
	/// </summary>
	/// <param name="keySelector">The key selector</param>
	public ConcurrentDictionaryEx(Func<TVal, TKey> keySelector)
	{
		_keySelector = keySelector;
	}

	/// <summary>
	/// Adds or updates the item based on the key in the dictionary
	/// </summary>
	/// <param name="item">The item to update or replace in the dictionary</param>
	public void AddOrUpdate(TVal item)
	{
		if (item == null) throw new ArgumentNullException(nameof(item));
		// Indexer assignment overwrites any existing entry, so of two items with equal keys only
		// the later one stays.
		this[_keySelector(item)] = item;
	}

	/// <summary>
	/// Removes the specified item from the list based on the key selection
	/// </summary>
	/// <param name="item">The item to remove</param>
	public void Remove(TVal item)
	{
		if (item == null) throw new ArgumentNullException(nameof(item));
		// Removes whatever is stored under the item's derived key, even a different object; an
		// absent key is ignored.
		TryRemove(_keySelector(item), out _);
	}

	/// <summary>
	/// Removes the specified item from the list based on the key provided
	/// </summary>
	/// <param name="key">The key of the item to remove</param>
	public void Remove(TKey key)
	{
		TryRemove(key, out _);
	}
}
