/*
 * Combines per-figure ratings into one weighted average, where each figure's rating r counts as r
 * + 1, clamped to 1..5. The RatingFunction overloads use prebuilt functions. The RatingKennzahlen
 * overloads build each function from its RatingKennzahl and add member-specific weight overrides
 * and DeltaParam shifts. Any NaN input value makes the whole result NaN. RatingCodeString emits
 * source lines for a weighted average of the same shape.
 */
using System;
using System.Collections.Generic;

using Evdavik.Compiler;
using System.Linq;

namespace teldarel.data
{
    /// <summary>
    /// Immutable pair of year-over-year changes; the RatingKennzahlen overload of Rating shifts
    /// grades when they pass ±0.04 or ±0.02.
    /// </summary>
    public class DeltaParam
    {
        public readonly double ekqanstieg;
        public readonly double gkranstieg;

        public DeltaParam(double ekqanstieg, double gkranstieg)
        {
            this.ekqanstieg = ekqanstieg;
            this.gkranstieg = gkranstieg;
        }
    }

    public static class Finanzen
    {
        /// <summary>
        /// values and rfunctions are paired by index; if all weights are zero, result / weights is
        /// 0 / 0 and gives NaN.
        /// </summary>
        public static double Rating(double[] values, RatingFunction[] rfunctions, DeltaParam DeltaParam)
        {
            double result = 0;
            int weights = 0;
            for (int i = 0; i < values.Length; ++i)
            {
                if (double.IsNaN(values[i]))
                {
                    return double.NaN;
                }
                RatingFunction.Result r = rfunctions[i].Rating(values[i], DeltaParam);

                // Example: rating 2.4 counts as 3.4; rating 4.5 becomes 5.5 and is clamped to 5;
                // rating -0.5 becomes 0.5 and is raised to 1.
                result += r.weight * Math.Max(Math.Min(r.rating + 1, 5), 1);
                weights += r.weight;
            }
            return result / weights;
        }

        public static double Rating(double[] values, RatingFunction[] rfunctions, DeltaParam DeltaParam, double[] korrekturen )
        {
            double result = 0;
            int weights = 0;
            for ( int i = 0; i < values.Length; ++i )
            {
                if (double.IsNaN(values[i]))
                {
                    return double.NaN;
                }
                RatingFunction.Result r = rfunctions[i].Rating ( values[i], DeltaParam );
                if ( korrekturen != null )
                {
                    // Corrections are added before the clamp, so none can push a figure outside
                    // 1..5.
                    r.rating += korrekturen[i];
                }

                result += r.weight * Math.Max(Math.Min(r.rating + 1, 5), 1);
                weights += r.weight;
            }
            return result / weights;
        }

        public static double Rating(double[] values, RatingKennzahlen rconstants, bool smooth, DeltaParam deltaParam)
        {
            return Rating(values, rconstants, smooth, deltaParam, null);
        }

      
        public static double Rating(double[] values, RatingKennzahlen rconstants, bool smooth, DeltaParam deltaParam, double[] korrekturen)
        {
            double result = 0;
            int weights = 0;
            // The loop runs over rconstants.kennzahlen, so values needs at least that many
            // entries; deltaParam is applied below instead of being passed to the function.
            for (int i = 0; i < rconstants.kennzahlen.Length; ++i)
            {
                if (double.IsNaN(values[i]))
                {
                    return double.NaN;
                }
                RatingKennzahl k = rconstants.kennzahlen[i];
                RatingFunction.Result r = k.CreateRatingFunction(smooth).Rating(values[i], null);
                double value = r.rating + 1;
                // With Weight 0, this member's weight becomes 5 when its grade is exactly 5 and 2
                // otherwise, overriding the weight the function returned.
                if (k.Weight == 0 && k.member == "eigenkapitalquotewirtschaftlichbereinigt")
                {
                    r.weight = value == 5 ? 5 : 2;
                }
                string member = k.member;
                if ( (member == "dynamischerVerschuldungsgrad_a") && (value == 5) )
                {
                    r.weight = 2;
                }
                if (deltaParam != null)
                {
                    switch (member)
                    {
                        case "eigenkapitalquotewirtschaftlichbereinigt":
                            // Example: ekqanstieg 0.05 lowers the grade by one, -0.05 raises it,
                            // and 0.03 leaves it unchanged; GKR_ROCE applies ±0.02 to gkranstieg
                            // in the same way.
                            if (deltaParam.ekqanstieg >= 0.04)
                            {
                                value--;
                            }
                            else if (deltaParam.ekqanstieg <= -0.04)
                            {
                                value++;
                            }
                            break;
                        case "GKR_ROCE":
                            if (deltaParam.gkranstieg >= 0.02)
                            {
                                value--;
                            }
                            else if (deltaParam.gkranstieg <= -0.02)
                            {
                                value++;
                            }
                            break;
                    }
                }
                if (korrekturen != null)
                {
                    // Example: grade 4, raised by the delta to 5 and then corrected by +1, reaches
                    // 6 and is clamped to 5.
                    value += korrekturen[i];
                }
                result += r.weight * Math.Max(Math.Min(value, 5), 1);
                weights += r.weight;
            }
            return result / weights;
        }

        /// <summary>
        /// Appends each function's lines to result, each followed by a blank line, and ends with
        /// one return statement. A function that fills Z adds a w_ weight term; every other
        /// function adds a bare r_ term and counts as weight 1 through warsch.
        /// </summary>
        public static System.Collections.Generic.List<string> RatingCodeString(
                CodeGeneratorArguments cga,
                RatingFunction[] rfunctions, bool WithDelta,
                 bool   Smooth
                )
        {
            List<string> result = new List<string>();
            int warsch = 0;
            List<string> weights = new List<string>();
            List<string> products = new List<string>();
            for (int i = 0; i < rfunctions.Length; ++i)
            {
                string Z = string.Empty;
                rfunctions[i].ToCodeString(cga, result, ref Z, WithDelta, Smooth);
                if (!string.IsNullOrEmpty(Z))
                {
                    weights.Add("w_" + rfunctions[i].Member);
                    products.Add(string.Format("w_{0} * r_{0}", rfunctions[i].Member));
                }
                else
                {
                    ++warsch;
                    products.Add("r_" + rfunctions[i].Member);
                }
                result.Add(string.Empty);
            }

            if (warsch > 0)
            {
                // Example: unweighted A and B followed by weighted C give return (r_A + r_B + w_C
                // * r_C)/ and then (w_C+2.0); on the next line.
                weights.Add(warsch.ToString() + ".0");
            }

            result.Add(string.Format("return ({0})/\r\n({1});",
                           string.Join(" + ", products), string.Join("+", weights)));

            return result;
        }
    }
}
