/*
 * Sums int values per time slot by adding each new value to the slot total, and empty slots hold
 * 0.
 */
namespace Util.Extended;

public class SumTimeLimitedIntQueue : GroupedTimeLimitedQueue<int>
{
    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="limit"></param>
    /// <param name="resolution"></param>
    public SumTimeLimitedIntQueue(TimeSpan limit, TimeSpan resolution)
        : base(limit, resolution, (current, newItem) => current.GroupedValue + newItem)
    {
    }
}
