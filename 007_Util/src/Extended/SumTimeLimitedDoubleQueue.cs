/*
 * Sums double values per time slot: the grouping delegate adds each new value to the slot's
 * running total, and padded slots start at 0.
 */
namespace Util.Extended;

public class SumTimeLimitedDoubleQueue : GroupedTimeLimitedQueue<double>
{
    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="limit"></param>
    /// <param name="resolution"></param>
    public SumTimeLimitedDoubleQueue(TimeSpan limit, TimeSpan resolution)
        : base(limit, resolution, (current, newItem) => current.GroupedValue + newItem)
    {
    }
}
