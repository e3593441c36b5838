/*
 * Sums long values per time slot and derives scaled points, the current slot's value and an
 * average. Each comes from raw slot sums or, in average mode, from sums divided by each slot's
 * item count.
 */
using Util.Helpers;

namespace Util.Extended;

/// <summary>
/// Sum grouping queue of longs
/// </summary>
public class SumTimeLimitedLongQueue : GroupedTimeLimitedQueue<long>
{
    private bool _isAverageMode = false;

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="limit"></param>
    /// <param name="resolution"></param>
    public SumTimeLimitedLongQueue(TimeSpan limit, TimeSpan resolution)
        : base(limit, resolution, (current, newItem) => current.GroupedValue + newItem)
    {
    }

    public (long Value, long Percent)[] GetPoints(long scale)
    {
        var items = _isAverageMode
            ? Items.Select(x => (long)MathSimple.Div(x.Data.GroupedValue, x.Data.ResolutionItems)).ToArray()
            : Items.Select(x => x.Data.GroupedValue).ToArray();

        if (items.Length == 0)
        {
            return [];
        }

        var min = items.Min();
        var max = items.Max();

        var percent = MathSimple.Div(scale, max - min);

        // Values 0, 4 and 8 with scale 80 give a factor of 10 and percents 0, 40 and 80.
        return items.Select(x => (x, (long)(x * percent))).ToArray();
    }

    public long? Current()
    {
        var last = LastGroup;

        if (last is null)
        {
            return null;
        }


        return _isAverageMode
            ? (long)MathSimple.Div(last.GroupedValue, last.ResolutionItems)
            : last.GroupedValue;
    }

    public double? Average()
    {
        long sum = 0;
        long totalResolutions = 0;
        int total = 0;
        
        bool hasItem = false;

        foreach (var item in Items)
        {
            var data = item.Data;

            // Only leading empty slots are skipped and later ones still count, so slots [empty, 6,
            // empty, 2] give a sum of 8 over 3 slots.
            if (!hasItem && data.ResolutionItems <= 0)
            {
                // skip leading empty grouped items
                continue;
            }

            hasItem = true;

            sum += data.GroupedValue;
            totalResolutions += data.ResolutionItems;
            total += 1;
        }

        if (!hasItem)
        {
            return null;
        }

        // Average mode divides by the merged item count, and otherwise the sum is divided by the
        // number of counted slots.
        return _isAverageMode
            ? MathSimple.Div(sum, totalResolutions)
            : MathSimple.Div(sum, total);
    }
}
