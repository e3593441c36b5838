/*
 * Keeps timestamped items in arrival order and drops those older than a sliding window on every
 * access. Each operation trims under one lock object, which GroupedTimeLimitedQueue also takes
 * through SyncRoot so that its multi-step updates run as a unit. Reads hand out array copies.
 */
using System.Collections;

namespace Util.Extended;

/// <summary>
/// A queue that automatically removes items older than the specified time
/// </summary>
/// <typeparam name="T"></typeparam>
public class TimeLimitedQueue<T> : IEnumerable<(DateTime Time, T Data)>, IReadOnlyCollection<(DateTime Time, T Data)>
{
    private readonly Queue<(DateTime, T)> _queue;
    private readonly object _syncRoot;


    /// <summary>
    /// Newest entry, kept apart because Queue&lt;T&gt; offers no peek at its tail. It is cleared
    /// whenever the queue empties.
    /// </summary>
    private (DateTime Time, T Data)? _lastItem;
    private readonly TimeSpan _limit;

    public TimeLimitedQueue(TimeSpan limit)
    {
        _queue = new Queue<(DateTime, T)>();
        _syncRoot = new object();
        _limit = limit;
    }

    public TimeSpan Limit => _limit;

    /// <summary>
    /// Monitor locks are reentrant, so a holder of this lock can still call the queue's own locking
    /// methods.
    /// </summary>
    internal object SyncRoot()
    {
        return _syncRoot;
    }

    public void Enqueue(T obj)
    {
        Enqueue(DateTime.UtcNow, obj);
    }

    /// <summary>
    /// Timestamps must arrive in ascending order, because trimming looks only at the front. An
    /// older stamp queued behind a newer one stays until it reaches the front.
    /// </summary>
    public void Enqueue(DateTime at, T obj)
    {
        lock (_syncRoot)
        {
            TrimToDate();

            _queue.Enqueue((at, obj));

            _lastItem = (at, obj);
        }
    }

    public bool TryPeekLast(out (DateTime Time, T Data) tail)
    {
        lock (_syncRoot)
        {
            TrimToDate();

            if (_lastItem is {} item)
            {
                tail = item;

                return true;
            }

            tail = default;

            return false;
        }
    }

    public (DateTime Time, T Data) PeekLast()
    {
        if (!TryPeekLast(out var tail))
        {
            throw new InvalidOperationException("Sequence contains no elements.");
        }

        return tail;
    }

    /// <summary>
    /// Example: limit 5 minutes, now 10:00, so items at 9:54 go. An item at exactly 9:55:00 is
    /// kept, since the test removes only strictly older items.
    /// </summary>
    private void TrimToDate()
    {
        var since = DateTime.UtcNow.Subtract(Limit);

        while(_queue.Count>0 && _queue.Peek().Item1 < since)
        {
            _queue.Dequeue();
        }

        if (_queue.Count == 0)
        {
            _lastItem = null;
        }
    }

    public virtual IEnumerable<(DateTime Time, T Data)> Items => ToArray();

    private (DateTime Time, T Data)[] ToArray()
    {
        lock (_syncRoot)
        {
            TrimToDate();

            return _queue.ToArray();
        }
    }

    public IEnumerator<(DateTime Time, T Data)> GetEnumerator()
    {
        // Enumerates a snapshot, so enqueues made during iteration neither show up nor break the
        // loop.
        return ToArray().AsEnumerable().GetEnumerator();
    }

    IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

    public int Count
    {
        get
        {
            lock (_syncRoot)
            {
                TrimToDate();

                return _queue.Count;
            }
        }
    }

    public void Clear()
    {
        lock (_syncRoot)
        {
            _queue.Clear();
            _lastItem = null;
        }
    }
}
