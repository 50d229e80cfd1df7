/*
 * Normal distribution functions: the standard density, the cumulative distribution in two
 * equivalent forms, and its inverse. pnorm evaluates rational approximations over coefficient
 * arrays in loops, while pnorm_checked evaluates the same approximations with named constants
 * written out as nested products; both split |x| into the ranges up to 0.66291, up to sqrt(32),
 * below 50 and beyond. qnorm starts from a rational approximation of the quantile and refines it
 * with one Newton step that calls pnorm_checked and the density, so a change to pnorm_checked
 * moves every quantile and every draw built on it.
 */
using System;

namespace Evdavik.Destiny
{
    public static class norm
    {
        /// <summary>
        /// 1/sqrt(2π), the peak of the standard density; M_SQRT_32 is sqrt(32), the bound between
        /// the middle and outer ranges.
        /// </summary>
        private const double M_1_SQRT_2PI = 0.398942280401432677939946059934;
        private const double M_SQRT_32 = 5.656854249492380195206754896838;
        private const double DBL_EPSILON = 2.2204460492503131e-16;
        /// <summary>
        /// Half of DBL_EPSILON; at or below it, x² is replaced by 0 in the central range.
        /// </summary>
        private const double EpsilonHalbe = 1.11022302462515654E-16;
        /// <summary>
        /// Multiplying by 1.6 and flooring rounds |x| down to a multiple of 0.625, which is used to
        /// split exp(-x²/2) into two factors.
        /// </summary>
        private const double SIXTEN = 1.6;

        public static double dnorm(double x)
        {
            return M_1_SQRT_2PI * Math.Exp(-0.5 * x * x);
        }
        public static double dnorm(double x, double mu, double sigma)
        {
            // A non-positive sigma gives NaN; otherwise the standardized density is divided by
            // sigma.
            if (sigma <= 0) return double.NaN;
            x = (x - mu) / sigma;
            return M_1_SQRT_2PI * Math.Exp(-0.5 * x * x) / sigma;
        }

        /*
         *	Coefficients for pnorm_checked()
         *	Cody, W.D. (1993).	"ALGORITHM 715: SPECFUN - A Portable FORTRAN
         *	Package of Special Function Routines and Test Drivers"
         *	acm Trans. Math. Software 19, 22-32.
         */

        private const double c0 = 0.39894151208813466;
        private const double c1 = 8.883149794388377;
        private const double c2 = 93.50665613217785;
        private const double c3 = 597.2702763948002;
        private const double c4 = 2494.5375852903726;
        private const double c5 = 6848.190450536283;
        private const double c6 = 11602.65143764735;
        private const double c7 = 9842.714838383978;
        private const double c8 = 1.0765576773720192e-8;

        private const double d0 = 22.266688044328117;
        private const double d1 = 235.387901782625;
        private const double d2 = 1519.3775994075547;
        private const double d3 = 6485.558298266761;
        private const double d4 = 18615.571640885097;
        private const double d5 = 34900.95272114598;
        private const double d6 = 38912.00328609327;
        private const double d7 = 19685.429676859992;

        private const double p0 = 0.215898534057957;
        private const double p1 = 0.12740116116024736;
        private const double p2 = 0.022235277870649807;
        private const double p3 = 0.0014216191932278934;
        private const double p4 = 2.9112874951168793e-05;
        private const double p5 = 0.023073441764940174;

        private const double q0 = 1.284260096144911;
        private const double q1 = 0.4682382124808651;
        private const double q2 = 0.06598813786892856;
        private const double q3 = 0.0037823963320275824;
        private const double q4 = 7.297515550839662e-05;

        private const double a0 = 2.2352520354606837;
        private const double a1 = 161.02823106855587;
        private const double a2 = 1067.6894854603709;
        private const double a3 = 18154.98125334356;
        private const double a4 = 0.06568233791820745;

        private const double b0 = 47.202581904688245;
        private const double b1 = 976.0985517377767;
        private const double b2 = 10260.932208618979;
        private const double b3 = 45507.78933502673;

        public static double pnorm(double x)
        {
            // NaN is returned as is, and infinities map to 0 or 1 before any range test.
            if (double.IsNaN(x)) return double.NaN;
            if (double.IsInfinity(x))
                if (x < 0) return 0;
                else return 1;

            double cum, ccum, temp, xden, xnum, del, xsq;

            double eps = EpsilonHalbe;
            double min = double.MinValue;
            double y = Math.Abs(x);
            // Central range: 0.5 plus x times a rational function of x², so x = 0 gives exactly
            // 0.5.
            if (y <= 0.66291)
            {
                xsq = 0.0;
                if (y > eps)
                {
                    xsq = x * x;
                }
                // Horner scheme: a[4] is the leading coefficient, and a[3] and b[3] are the
                // constant terms added after the loop.
                xnum = a[4] * xsq;
                xden = xsq;
                for (int i = 1; i <= 3; i++)
                {
                    xnum = (xnum + a[i - 1]) * xsq;
                    xden = (xden + b[i - 1]) * xsq;
                }
                temp = x * (xnum + a[3]) / (xden + b[3]);
                del = temp;
                cum = 0.5 + del;
                ccum = 0.5 - del;
            }
            else if (y <= M_SQRT_32)
            {
                // Middle range: the lower-tail value at -|x| is exp(-y²/2) times a rational
                // function of y; for positive x the two tails are swapped.
                xnum = c[8] * y;
                xden = y;
                for (int i = 1; i <= 7; i++)
                {
                    xnum = (xnum + c[i - 1]) * y;
                    xden = (xden + d[i - 1]) * y;
                }
                temp = (xnum + c[7]) / (xden + d[7]);
                // exp(-y²/2) is built as exp(-xsq²/2)·exp(-del/2) with xsq² + del = y²; for y = 2,
                // xsq = 1.875 and del = 0.484375, and their parts add up to 4.
                xsq = Math.Floor(y * SIXTEN) / SIXTEN;
                del = (y - xsq) * (y + xsq);
                cum = Math.Exp(-xsq * xsq * 0.5) * Math.Exp(-del * 0.5) * temp;
                ccum = 1.0 - cum;

                if (x > 0.0)
                {
                    temp = cum;
                    cum = ccum;
                    ccum = temp;
                }
            }
            /* else	  |x| > sqrt(32) = 5.657 : */
            /* the next two case differentiations were really for lower_tail, but *
            *  turn out as always wise:*/
            else if (y < 50)/* small relative error*/
            {
                // Outer range: an asymptotic series in 1/x², divided by |x| and multiplied by the
                // same split exponential; xsq here is floored from the signed x, yet xsq² + del
                // still equals x².
                xsq = 0;
                cum = 0;
                xsq = 1.0 / (x * x);
                xnum = p[5] * xsq;
                xden = xsq;
                for (int i = 1; i <= 4; i++)
                {
                    xnum = (xnum + p[i - 1]) * xsq;
                    xden = (xden + q[i - 1]) * xsq;
                }
                cum = xsq * (xnum + p[4]) / (xden + q[4]);
                cum = (M_1_SQRT_2PI - cum) / y;
                xsq = Math.Floor(x * SIXTEN) / SIXTEN;
                del = (x - xsq) * (x + xsq);
                cum = Math.Exp(-xsq * xsq * 0.5) * Math.Exp(-del * 0.5) * cum;
                ccum = 1.0 - cum;
                if (x > 0.0)
                {
                    temp = cum;
                    cum = ccum;
                    ccum = temp;
                }
            }
            else if (x > 0.0)
            {/* else  x >= 50 */
                cum = 1.0;
                ccum = 0.0;
            }
            else
            {	/* x < -50 */
                cum = 0.0;
                ccum = 1.0;
            }

            if (cum < min) cum = 0.0;
            if (ccum < min) ccum = 0.0;

            return cum;
        }
        /// <summary>
        /// A zero sigma gives 0 below mu and 1 at or above it.
        /// </summary>
        public static double pnorm(double x, double mu, double sigma)
        {
            // Negative sigma gives NaN; with NaN x or mu and sigma 0, the division yields NaN,
            // which pnorm returns.
            if (sigma < 0)
                return double.NaN;
            if (sigma == 0 && !double.IsNaN(x) && !double.IsNaN(mu))
                return x < mu ? 0 : 1;

            return pnorm((x - mu) / sigma);
        }

        public static double pnorm_checked(double x)
        {
            // NaN is not tested: it fails every range comparison and ends in the last branch,
            // which returns 0.
            if (double.IsInfinity(x))
                if (x < 0) return 0;
                else return 1;

            double xabs = Math.Abs(x);

            /* IEEE systems could use return 0.5*erfc(-x/M_SQRT2) */
            if (xabs <= 0.66291)
            {
                /* |x| <= 0.66291, take care not to drop *x==0 when UNDERFLOW_ok! */
                double xsq = 0;
                if (xabs > EpsilonHalbe)
                    xsq = x * x;

                // Returns 0.5 plus x times the central rational function, the same value as in
                // pnorm.
                return x * ((((a4 * xsq + a0) * xsq + a1) * xsq + a2)
                                *xsq + a3) / (((((xsq + b0) * xsq + b1) * xsq + b2)
                                               *xsq + b3)) + 0.5;
            }
            else if (xabs <= M_SQRT_32)
            {
                /* |x| in <0.66291, 5.656854247495712> */
                var xnum = ((((((((c8 * xabs + c0) * xabs + c1) * xabs + c2) * xabs
                 + c3) * xabs + c4) * xabs + c5) * xabs + c6) * xabs + c7);
                var xden = ((((((((xabs + d0) * xabs + d1) * xabs + d2) * xabs
                         + d3) * xabs + d4) * xabs + d5) * xabs + d6) * xabs + d7);

                // Splits exp(-x²/2) as pnorm does; for x > 0 the lower tail is subtracted from 1.
                var xsq = Math.Floor(xabs * SIXTEN) / SIXTEN;
                var del = (xabs - xsq) * (xabs + xsq);
                var tmp = Math.Exp(-xsq * xsq * 0.5) * Math.Exp(-del * 0.5) * xnum / xden;
                if (x > 0)
                {
                    return 1 - tmp;
                }
                else
                {
                    return tmp;
                }
            }
            else if (xabs < 50)
            {
                /* |x| in [5.656854247495712, 50) */

                var x2i = 1 / (x * x);
                // Asymptotic correction in 1/x², subtracted from 1/sqrt(2π) before dividing by
                // |x|.
                var del = x2i * (((((p5 * x2i + p0) * x2i + p1) * x2i + p2) * x2i + p3) * x2i + p4) / (((((x2i + q0) * x2i + q1) * x2i + q2) * x2i + q3) * x2i + q4);


                var xsq = Math.Floor(x * SIXTEN) / SIXTEN;
                del = Math.Exp(-xsq * xsq * 0.5) * Math.Exp((xsq - x) * (x + xsq) * 0.5) * (M_1_SQRT_2PI - del)
                    / xabs;
                if (x > 0)
                {
                    return 1 - del;
                }
                else
                {
                    return del;
                }
            }
            else
            {
                /* |x| >= 50 */
                if (x > 0)
                {
                    return 1;
                }
                else
                    return 0.0;
            }
        }
        public static double pnorm_checked(double x, double mu, double sigma)
        {
            // sigma is not checked; sigma 0 turns x ≠ mu into an infinity, which maps to 0 or 1,
            // and x = mu into NaN, which returns 0.
            return pnorm_checked((x - mu) / sigma);
        }

        /*
         *	Coefficients for pnorm()
         */
        private static double[] c = { 0.39894151208813466, 8.883149794388377, 93.50665613217785, 597.2702763948002,
                                 2494.5375852903726, 6848.190450536283, 11602.65143764735, 9842.714838383978,
                                 1.0765576773720192e-8 };

        /// <summary>
        /// The arrays hold the same values as the named constants above, in index order (c[8]
        /// equals c8, a[4] equals a4), so any change must be made in both places.
        /// </summary>
        private static double[] d = {
                                 22.266688044328117, 235.387901782625, 1519.3775994075547, 6485.558298266761,
                                 18615.571640885097, 34900.95272114598, 38912.00328609327, 19685.429676859992
                             };

        private static double[] p = {
                                 0.215898534057957, 0.12740116116024736, 0.022235277870649807,
                                 0.0014216191932278934, 2.9112874951168793e-05, 0.023073441764940174
                             };

        private static double[] q = {
                                 1.284260096144911, 0.4682382124808651, 0.06598813786892856,
                                 0.0037823963320275824, 7.297515550839662e-05
                             };

        private static double[] a = {
                                 2.2352520354606837, 161.02823106855587, 1067.6894854603709,
                                 18154.98125334356, 0.06568233791820745
                             };

        private static double[] b = {
                                 47.202581904688245, 976.0985517377767, 10260.932208618979, 45507.78933502673
                             };

        public static double qnorm(double p)
        {
            // q is p centred at 0.5; |q| up to 0.42 uses a rational function of q², and the tails
            // use one of r = sqrt(-ln min(p, 1 - p)).
            double q = p - 0.5;
            double r, val;
            if (Math.Abs(q) <= .42)
            {
                r = q * q;
                val = q * (((-25.44106049637 * r + 41.39119773534) * r - 18.61500062529) * r + 2.50662823884) / ((((3.13082909833 * r - 21.06224101826) * r + 23.08336743743) * r - 8.4735109309) * r + 1.0);
            }
            else
            {
                r = p;
                // r becomes the smaller of p and 1 - p, so both tails share one formula and the
                // sign is restored afterwards from q.
                if (q > 0)
                {
                    r = 1 - p;
                }
                if (r > DBL_EPSILON)
                {
                    r = Math.Sqrt(-Math.Log(r));
                    /* r = sqrt(-log(r))  <==>  min(p, 1-p) = exp( - r^2 ) */
                    val = (((2.32121276858 * r + 4.85014127135) * r - 2.29796479134) * r - 2.78718931138) / ((1.63706781897 * r + 3.54388924762) * r + 1.0);
                    if (q < 0.0)
                    {
                        val = -val;
                    }
                }
                else
                { /* p is 0 or 1 */
                    // Beyond machine epsilon in the tail, an asymptotic expansion in r = -2
                    // ln(min(p, 1 - p)) is returned without the Newton step. Below 1e-300, for p
                    // of exactly 0 or 1, and for p outside [0, 1], the result is an infinity with
                    // the sign of q.
                    if (r > 1e-300)
                    {
                        r = -2 * Math.Log(r);
                        var value = Math.Log(2 * Math.PI * r);
                        value = value / r + (2 - value) / (r * r) + (-14 + 6 * value - value * value) / (2 * r * r * r);
                        r = Math.Sqrt(r * (1 - value));
                        if (q < 0) r = -r;

                        return r;
                    }
                    return q < 0 ? double.NegativeInfinity : double.PositiveInfinity;
                }
            }

            /* The final Newton step */
            return val - (pnorm_checked(val) - p) / (M_1_SQRT_2PI * Math.Exp(-0.5 * val * val));
        }

        public static double qnorm(double p, double mu, double sigma)
        {
            // Scales and shifts the standard quantile, so qnorm(0.5, 10, 2) is 10; the Draw
            // methods of NormalDistribution and LogNormalDistribution go through it.
            return mu + sigma * qnorm(p);
        }
    }
}
