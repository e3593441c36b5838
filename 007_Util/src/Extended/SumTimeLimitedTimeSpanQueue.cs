/*
 * Sums TimeSpan values per time slot, adding each new duration to the slot's total, and padded
 * slots start at TimeSpan.Zero.
 */
using Util.Helpers;

namespace Util.Extended;

public class SumTimeLimitedTimeSpanQueue : GroupedTimeLimitedQueue<TimeSpan>
{
    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="limit"></param>
    /// <param name="resolution"></param>
    public SumTimeLimitedTimeSpanQueue(TimeSpan limit, TimeSpan resolution)
        : base(limit, resolution, (current, newItem) => current.GroupedValue + newItem)
    {
    }
}
