/*
 * Groups values into consecutive time slots of one fixed width over a sliding window, held in an
 * inner TimeLimitedQueue whose lock every member shares. Each access first pads empty slots up to
 * now, so the tail is the current slot. Enqueue merges a value into that slot through the grouping
 * delegate or starts a new slot. Reads return snapshots that include the empty slots.
 */
using System.Diagnostics.CodeAnalysis;
using System.Collections;

using Util.Helpers;

namespace Util.Extended;

public class GroupedTimeLimitedQueue<T> : IEnumerable<(DateTime Time, GroupedTimeLimitedQueue<T>.QueueData Data)>,
    IReadOnlyCollection<(DateTime Time, GroupedTimeLimitedQueue<T>.QueueData Data)>
{
    /// <summary>
    /// Per-slot state: ResolutionItems counts the merged values and is 0 for padding, and
    /// GroupedValue holds their combined result. Enqueue changes the stored instance in place.
    /// </summary>
    public record QueueData
    {
        protected QueueData(QueueData original)
        {
            _ResolutionItems = original._ResolutionItems;
            _GroupedValue = original._GroupedValue;
        }

        [SuppressMessage("ReSharper", "UseObjectOrCollectionInitializer")]
        public QueueData()
        {

        }

        private int _ResolutionItems = 0;
        private T _GroupedValue = default!;

        public int ResolutionItems
        {
            get => _ResolutionItems;
            set => _ResolutionItems = value;
        }

        public T GroupedValue
        {
            get => _GroupedValue;
            set => _GroupedValue = value;
        }
    }


    private readonly TimeSpan _resolution;
    protected readonly TimeLimitedQueue<QueueData> _items;
    /// <summary>
    /// Gets the current slot and the new value, and returns the slot's new grouped value.
    /// </summary>
    private readonly Func<QueueData, T, T> _groupPredicate;

    public GroupedTimeLimitedQueue(TimeSpan limit, TimeSpan resolution, Func<QueueData, T, T> groupPredicate)
    {
        if (resolution <= TimeSpan.Zero)
        {
            throw new ArgumentOutOfRangeException(nameof(resolution), resolution, "Resolution must be greater than zero.");
        }

        if (limit < resolution)
        {
            throw new ArgumentOutOfRangeException(nameof(limit), limit, "Limit must be greater than or equal to the resolution.");
        }

        _resolution = resolution;
        _groupPredicate = groupPredicate;
        _items = new TimeLimitedQueue<QueueData>(limit);
        PaddResolution();
    }

    /// <summary>
    /// Enqueue
    /// </summary>
    /// <param name="item"></param>
    public void Enqueue(T item)
    {
        lock (_items.SyncRoot())
        {
            // Padding leaves at least one slot, starting no earlier than one resolution before
            // now, so PeekLast cannot throw here.
            PaddResolution();

            var (time, current) = _items.PeekLast();

            // A tail exactly one resolution old fails this test, so the else branch adds a slot
            // stamped with the current time.
            if (time > DateTime.UtcNow.Subtract(_resolution))
            {
                // update
                current.GroupedValue = _groupPredicate(current, item);
                current.ResolutionItems++;
            }
            else
            {
                _items.Enqueue(new QueueData()
                {
                    ResolutionItems = 1,
                    GroupedValue = item
                });
            }
        }
    }


    public void PaddResolution()
    {
        lock (_items.SyncRoot())
        {
            DateTime after;
            // With a tail, padding resumes one resolution after it. An empty queue starts at the
            // window's start, rounded down according to the resolution's size. Minutes and Seconds
            // are components, not totals, so a 90 second resolution rounds to the minute.
            if (_items.TryPeekLast(out var last))
            {
                after = last.Time.Add(_resolution);
            }
            else
            {
                // Example: limit 10 minutes, resolution 1 minute, now 12:07:30. The start 11:57:30
                // rounds to 11:57:00 and slots run to 12:07:00. Trimming then drops 11:57:00 as
                // older than the window, which leaves 10 slots.
                after = DateTime.UtcNow.Subtract(_items.Limit);

                if (_resolution.TotalDays >= 1)
                {
                    after = new DateTime(after.Year, after.Month, after.Day);
                }
                else if (_resolution.TotalHours >= 1)
                {
                    after = new DateTime(after.Year, after.Month, after.Day, after.Hour, 0, 0);
                }
                else if (_resolution.Minutes >= 1)
                {
                    after = new DateTime(after.Year, after.Month, after.Day, after.Hour, after.Minute, 0);
                }
                else if (_resolution.Seconds >= 1)
                {
                    after = new DateTime(after.Year, after.Month, after.Day, after.Hour, after.Minute, after.Second);
                }
            }

            // Padded slots hold no items and a default value. The loop stops at the first slot
            // time that is not before now.
            while (after < DateTime.UtcNow)
            {
                _items.Enqueue(after, new QueueData() { ResolutionItems = 0, GroupedValue = default! });
                after = after.Add(_resolution);
            }

        } // lock
    }

    public IEnumerable<(DateTime Time, QueueData Data)> Items
    {
        get
        {
            lock (_items.SyncRoot())
            {
                PaddResolution();

                return _items.Items;
            }
        }
    }

    protected QueueData? LastGroup
    {
        get
        {
            lock (_items.SyncRoot())
            {
                PaddResolution();

                return _items.TryPeekLast(out var last) ? last.Data : null;
            }
        }
    }

    public IEnumerator<(DateTime Time, QueueData Data)> GetEnumerator()
    {
        lock (_items.SyncRoot())
        {
            PaddResolution();

            return _items.GetEnumerator();
        }
    }

    IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

    public int Count
    {
        get
        {
            lock (_items.SyncRoot())
            {
                PaddResolution();

                return _items.Count;
            }
        }
    }

    public void Clear()
    {
        // Takes only the inner lock, and the next access pads a full window again.
        _items.Clear();
    }
}
