/*
 * Stores values in a ConcurrentDictionary under keys derived from them by a selector fixed at
 * construction, behaving the same as ConcurrentDictionaryEx. Writes through the selector replace
 * any entry under the same key.
 */
using System.Collections.Concurrent;
using Util;

namespace Util.Extended;

/// <summary>
/// Dictionary with predefined key selector
/// </summary>
/// <typeparam name="TKey">The key type</typeparam>
/// <typeparam name="TVal">The value type</typeparam>
public class DictionaryEx<TKey, TVal> : ConcurrentDictionary<TKey, TVal>
{
	/// <summary>
	/// Set only by the constructor and run on every item passed to AddOrUpdate or Remove(TVal).
	/// </summary>
	private Func<TVal, TKey> _keySelector;

	/// <summary>
	/// Construct the DictionaryEx
	/// </summary>
	/// <param name="keySelector">The key selector</param>
	public DictionaryEx(Func<TVal, TKey> keySelector)
	{
		_keySelector = keySelector;
	}

	/// <summary>
	/// Adds or updates the item based on the key in the dictionary
	/// </summary>
	/// <param name="item">The item to update or replace in the dictionary</param>
	public void AddOrUpdate(TVal item)
	{
		// Null items are rejected before the selector runs, so the selector never receives null.
		if (item == null) throw new ArgumentNullException(nameof(item));
		this[_keySelector(item)] = item;
	}

	/// <summary>
	/// Removes the specified item from the list based on the key selection
	/// </summary>
	/// <param name="item">The item to remove</param>
	public void Remove(TVal item)
	{
		if (item == null) throw new ArgumentNullException(nameof(item));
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
