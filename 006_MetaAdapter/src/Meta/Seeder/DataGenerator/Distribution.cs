/*
 * Abstract base for the numeric samplers: subclasses supply SampleDouble, and the integer and
 * decimal helpers convert that single continuous draw, so each helper call uses the same random
 * numbers as SampleDouble.
 */
namespace Meta.Seeder.DataGenerator;

/// <summary>
/// A sampling strategy: maps a random source to a numeric value.
/// Concrete distributions cover the shapes typically wanted when planting
/// test data — bell curves for ages/scores, heavy tails for amounts,
/// and flat ranges.
/// </summary>
public abstract class Distribution
{
    protected Distribution()
    {
    }

    public abstract double SampleDouble(Random rng);

    /// <summary>Rounds the continuous sample to the nearest integer.</summary>
    public long SampleLong(Random rng)
    {
        // Midpoints round away from zero, so 2.5 gives 3 and -2.5 gives -3; checked makes a sample
        // outside the long range throw OverflowException.
        return checked((long)Math.Round(this.SampleDouble(rng), MidpointRounding.AwayFromZero));
    }

    /// <summary>Returns the raw continuous sample — callers can Round() before casting.</summary>
    public decimal SampleDecimal(Random rng)
    {
        return (decimal)this.SampleDouble(rng);
    }
}
