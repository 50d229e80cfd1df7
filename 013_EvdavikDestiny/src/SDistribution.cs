/*
 * Extension methods that wrap a distribution in a bounding, rounding, scaling or shifting
 * distribution. Where the wrapper would have no effect, the input distribution is returned
 * unchanged.
 */
using Evdavik.Algebra;
using Evdavik.Numerics;


namespace Evdavik.Destiny
{
    public static class SDistribution
    {
        public static IDistribution Minimum(this IDistribution towrap, double minimum)
        {
            // NaN, infinity or double.MinValue all mean that no lower bound is applied.
            if (minimum.IsNaNOrInfinity() || minimum == double.MinValue)
            {
                return towrap;
            }

            return new MinimumDistribution(towrap, minimum);
        }

        public static IDistribution Maximum(this IDistribution towrap, double maximum)
        {
            // NaN, infinity or double.MaxValue all mean that no upper bound is applied.
            if (maximum.IsNaNOrInfinity() || maximum == double.MaxValue)
            {
                return towrap;
            }

            return new MaximumDistribution(towrap, maximum);
        }

        public static IDistribution Round(this IDistribution towrap, int decimals)
        {
            // Always wraps, even when decimals would leave values unchanged.
            return new RoundDistribution(towrap, decimals);
        }

        public static IDistribution Factorize(this IDistribution towrap, double factor)
        {
            if (factor == 1)
            {
                return towrap;
            }

            if (factor == 0)
            {
                // A factor of zero is replaced by a zero Constant, and the wrapped distribution is
                // dropped.
                return new Constant(0);
            }

            return new FactorizeDistribution(towrap, factor);
        }


        public static IDistribution Translate(this IDistribution towrap, double offset)
        {
            // A NaN, infinite or zero offset returns the input unchanged.
            if (offset.IsNaNOrInfinity() || offset == 0)
            {
                return towrap;
            }

            return new TranslateDistribution(towrap, offset);
        }




    }
}
