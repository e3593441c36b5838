/*
 * Samples Zipf ranks from 1 to n by building a normalized cumulative weight table once, then
 * binary-searching it with a uniform random value on each draw.
 */
using System;

namespace Meta.Seeder.DataGenerator
{
    public sealed class Zipf(int n, double alpha = 1.0) : Distribution
    {
        readonly int _n = n;
        readonly double _alpha = alpha;
        readonly double[] _cdf = Zipf.BuildCdf(n, alpha);
        public int ElementCount { get => _n; }
        public double Alpha { get => _alpha; }

        /// <summary>
        /// Rank k gets weight 1/k^alpha; with n=3 and alpha=1, weights 1, 0.5 and 0.333 sum to
        /// 1.833, giving cdf values 0.545, 0.818 and 1.0.
        /// </summary>
        static double[] BuildCdf(int n, double alpha)
        {
            double total = 0.0;
            for (int i = 0; i < n; i++)
            {
                total += 1.0 / Math.Pow(i + 1, alpha);
            }

            double[] cdf = new double[n];
            double acc = 0.0;
            for (int i = 0; i < n; i++)
            {
                acc += 1.0 / Math.Pow(i + 1, alpha);
                cdf[i] = acc / total;
            }

            return cdf;
        }

        public override double SampleDouble(Random rng)
        {
            double r = rng.NextDouble();

            int left = 0;
            int right = _cdf.Length - 1;
            // Finds the first entry not below r; r=0.7 lands on index 1, which is returned as rank
            // 2.
            while (left < right)
            {
                int mid = (left + right) >> 1;
                if (_cdf[mid] < r)
                {
                    left = mid + 1;
                }
                else
                {
                    right = mid;
                }
            }

            return left + 1;
        }
    }
}
