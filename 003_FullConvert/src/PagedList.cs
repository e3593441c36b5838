/*
 * Presents a read-only list whose items come from a PageSource in fixed-size pages, loaded on
 * demand and kept in a dictionary keyed by page number, beside a second dictionary of last-access
 * times. Each index read loads its page and possibly one neighbour. It then drops every page
 * except page 0 that has gone unread longer than the lifetime in milliseconds. The total count is
 * fetched once and cached, and writes and searches are not supported.
 */
using System;
using System.Collections;
using System.Collections.Generic;

public class PagedList<T> : IList<T>, IList
{
	readonly PageSource<T> _page;
	/// <summary>
	/// When the shorter constructors leave them unset, a page holds 100 items and the lifetime is
	/// 10000 ms.
	/// </summary>
	readonly int _pageSize = 100;
	readonly long _cacheLifetime = 10000;
	/// <summary>
	/// -1 marks the count as not yet fetched. Count loads it on first read and keeps it, so later
	/// changes in the source are not seen.
	/// </summary>
	int _count = -1;
	readonly Dictionary<int, IList<T>> _cache = new();
	readonly Dictionary<int, DateTime> _cacheDates = new();

	public PagedList(PageSource<T> page, int pageSize, int cacheLifetime)
	{
		_page = page;
		_pageSize = pageSize;
		_cacheLifetime = cacheLifetime;
	}

	public PagedList(PageSource<T> page, int pageSize)
	{
		_page = page;
		_pageSize = pageSize;
	}

	public PagedList(PageSource<T> page)
	{
		_page = page;
	}

	public PageSource<T> GetPageSource() => _page;

	public int GetPageSize() => _pageSize;

	public long GetExpiryMilliseconds() => _cacheLifetime;

	public virtual int Count
	{
		get
		{
			if (_count == -1) {
				LoadCount();
			}
			return _count;
		}
		protected set => _count = value;
	}

	public T this[int index] {
		get {
			// Example with page size 100: index 275 gives page 2, item 75. Item 75 is past the
			// middle, so page 3 is also loaded when 2 is below Count / 100. An item below 50 would
			// load page 1 instead, and item 50 exactly loads no neighbour.
			var pageIndex = index / GetPageSize();
			var itemIndex = index % GetPageSize();
			TouchPage(pageIndex);
			if (itemIndex > GetPageSize() / 2 && pageIndex < (Count / GetPageSize())) {
				TouchPage(pageIndex + 1);
			}
			if (itemIndex < GetPageSize() / 2 && pageIndex > 0) {
				TouchPage(pageIndex - 1);
			}
			// Eviction runs after the touches, so the pages just read have fresh times and survive
			// it.
			EvictExpiredPages();

			// A page whose entry is still null yields default instead of an item.
			return _cache[pageIndex] == null ? default : _cache[pageIndex][itemIndex];
		}
		set => throw new NotSupportedException();
	}

	object IList.this[int index] {
		get => this[index];
		set => throw new NotSupportedException();
	}

	public IEnumerator<T> GetEnumerator()
	{
		for (int i = 0; i < Count; i++) {
			yield return this[i];
		}
	}

	IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

	public void Add(T value) => throw new NotSupportedException();

	int IList.Add(object value) => throw new NotSupportedException();

	bool IList.Contains(object value) => Contains((T)value);

	public bool Contains(T value) => false;

	public void Clear() => throw new NotSupportedException();

	int IList.IndexOf(object value) => IndexOf((T)value);

	public int IndexOf(T value) => -1;

	public void Insert(int index, T value) => throw new NotSupportedException();

	void IList.Insert(int index, object value) => Insert(index, (T)value);

	public void RemoveAt(int index) => throw new NotSupportedException();

	void IList.Remove(object value) => throw new NotSupportedException();

	public bool Remove(T value) => throw new NotSupportedException();

	public void CopyTo(T[] array, int index) => throw new NotSupportedException();

	void ICollection.CopyTo(Array array, int index) => throw new NotSupportedException();

	public object SyncRoot => this;
	public bool IsSynchronized => false;
	public bool IsReadOnly => true;
	public bool IsFixedSize => false;

	public void EvictExpiredPages()
	{
		foreach (var index in new List<int>(this._cacheDates.Keys)) {
			if (index == 0) continue; // always in memory
			if ((DateTime.Now - this._cacheDates[index]).TotalMilliseconds > GetExpiryMilliseconds()) {
				this._cache.Remove(index);
				this._cacheDates.Remove(index);
			}
		}
	}

	protected virtual void SetPage(int index, IList<T> value)
	{
		// Only pages already reserved by TouchPage are stored, so a fetched page for an index
		// missing from the cache is dropped.
		if (this._cache.ContainsKey(index)) {
			this._cache[index] = value;
		}
	}

	protected virtual void TouchPage(int index)
	{
		// The null placeholder and timestamp go in before loading because SetPage only writes into
		// existing keys.
		if (!this._cache.ContainsKey(index)) {
			this._cache.Add(index, null);
			this._cacheDates.Add(index, DateTime.Now);
			LoadPage(index);
		} else {
			this._cacheDates[index] = DateTime.Now;
		}
	}

	protected virtual void LoadCount()
	{
		Count = GetTotalCount();
	}

	protected virtual void LoadPage(int index)
	{
		SetPage(index, FetchPage(index));
	}

	protected IList<T> FetchPage(int index)
	{
		return GetPageSource().FetchRange(index * GetPageSize(), GetPageSize());
	}

	protected int GetTotalCount()
	{
		return GetPageSource().FetchCount();
	}
}
