/*
 * Draws normally distributed values with the cosine branch of Box–Muller, then scales the standard
 * normal z to mean + z * stdDev.
 */
namespace Meta.Seeder.DataGenerator;

/// <summary>
/// Box–Muller transform producing X ~ N(mean, stdDev^2). Stateless — each call
/// draws two fresh uniforms, so we never stash the spare value.
/// </summary>
public sealed class Normal : Distribution
{
    private readonly double mean;
    private readonly double stdDev;

    public Normal(double mean, double stdDev)
    {
        this.mean = mean;
        this.stdDev = stdDev;
    }

    public double Mean => this.mean;
    public double StdDev => this.stdDev;

    public override double SampleDouble(Random rng)
    {
        // 1 - NextDouble() lies in (0, 1], so log() never sees zero.
        double u1 = 1.0 - rng.NextDouble();
        // u2 only feeds the cosine, so the same shift into (0, 1] does no harm there.
        double u2 = 1.0 - rng.NextDouble();
        double z = Math.Sqrt(-2.0 * Math.Log(u1)) * Math.Cos(2.0 * Math.PI * u2);
        // Example: mean 50, stdDev 10 and z = 1.2 give 62.
        return this.mean + z * this.stdDev;
    }
}
