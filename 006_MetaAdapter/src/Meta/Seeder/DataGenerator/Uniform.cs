/*
 * Draws values spread evenly between Min and Max by scaling one NextDouble draw; since NextDouble
 * stays below 1, for min 10 and max 20 every sample is at least 10 and below 20.
 */
namespace Meta.Seeder.DataGenerator;

/// <summary>Uniform sampler over <c>[min, max)</c>.</summary>
public sealed class Uniform : Distribution
{
    private readonly double min;
    private readonly double max;

    public Uniform(double min, double max)
    {
        this.min = min;
        this.max = max;
    }

    public double Min
    {
        get { return this.min; }
    }

    public double Max
    {
        get { return this.max; }
    }

    public override double SampleDouble(Random rng)
    {
        return this.Min + (rng.NextDouble() * (this.Max - this.Min));
    }
}
