/*
 * Sums float values per time slot and turns the slot totals into chart points scaled against the
 * spread between the smallest and largest total.
 */
using Util.Helpers;

namespace Util.Extended;

public class SumTimeLimitedFloatQueue : GroupedTimeLimitedQueue<float>
{
    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="limit"></param>
    /// <param name="resolution"></param>
    public SumTimeLimitedFloatQueue(TimeSpan limit, TimeSpan resolution)
        : base(limit, resolution, (current, newItem) => current.GroupedValue + newItem)
    {
    }

    public (float Value, float Percent)[] GetPoints(float scale)
    {
        var items = Items.Select(x => x.Data.GroupedValue).ToArray();

        if (items.Length == 0)
        {
            return [];
        }

        var min = items.Min();
        var max = items.Max();

        // Each point is the total times scale divided by (max - min). For example, totals 0, 5 and
        // 10 with scale 100 give a factor of 10 and points (0,0), (5,50) and (10,100).
        var percent = (float)MathSimple.Div(scale, max - min);

        return items.Select(x => (x, x * percent)).ToArray();
    }
}
