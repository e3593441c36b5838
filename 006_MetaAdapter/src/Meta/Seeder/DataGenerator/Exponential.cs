/*
 * Draws exponentially distributed values through the inverse CDF: a uniform u in [0, 1) becomes
 * -ln(1 - u) / lambda, whose mean is 1 / lambda.
 */
namespace Meta.Seeder.DataGenerator;

/// <summary>Inverse-CDF sampler for X ~ Exp(lambda). Always non-negative.</summary>
public sealed class Exponential : Distribution
{
    private readonly double lambda;

    public Exponential(double lambda)
    {
        this.lambda = lambda;
    }

    public double Lambda
    {
        get { return this.lambda; }
    }

    public override double SampleDouble(Random rng)
    {
        return -Math.Log(1.0 - rng.NextDouble()) / this.Lambda;
    }
}
