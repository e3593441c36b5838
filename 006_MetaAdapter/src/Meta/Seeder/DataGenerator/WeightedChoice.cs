/*
 * Picks one of a fixed set of values with probability proportional to its weight, using a
 * prefix-sum array built once in the constructor and one binary search per draw.
 */
namespace Meta.Seeder.DataGenerator;

/// <summary>
/// Weighted discrete sampler over labelled outcomes. The cumulative-weight
/// array is pre-built at construction so each <see cref="Sample(Random)"/>
/// call is O(log N) via binary search — cheap enough to use per row.
/// </summary>
public sealed class WeightedChoice<T>
{
    private readonly T[] symbols;
    private readonly double[] cumulative;
    private readonly double total;

    public WeightedChoice(IEnumerable<(T value, double weight)> entries)
    {
        List<(T value, double weight)> list = entries.ToList();

        if (list.Count == 0)
        {
            throw new ArgumentException("At least one weighted entry is required.");
        }

        this.symbols = list.Select(e => e.value).ToArray();
        this.cumulative = new double[list.Count];

        double running = 0.0;
        for (int i = 0; i < list.Count; i++)
        {
            // Zero and negative weights are rejected because they would make the running sums stop
            // increasing and break the binary search.
            if (list[i].weight <= 0)
            {
                throw new ArgumentException("Each weight must be > 0.");
            }

            running += list[i].weight;
            this.cumulative[i] = running;
        }

        this.total = running;
    }

    public T Sample(Random rng)
    {
        // Example: weights 1, 3 and 6 give cumulative sums 1, 4 and 10; a target of 4.7 lands on
        // the third value, and a target of 0 on the first.
        double target = rng.NextDouble() * this.total;

        // Binary search for first cumulative >= target.
        int lo = 0;
        int hi = this.cumulative.Length - 1;

        while (lo < hi)
        {
            int mid = (lo + hi) / 2;

            if (this.cumulative[mid] < target)
            {
                lo = mid + 1;
            }
            else
            {
                hi = mid;
            }
        }

        return this.symbols[lo];
    }
}
