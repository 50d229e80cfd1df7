/*
 * Continuous form of the descending grading: between two thresholds the grade is interpolated
 * linearly, and the extremes are fixed at -0.5 and the threshold count + 0.5. ResultString writes
 * a matching expression over a variable temp for generated code.
 */
using System.Globalization;

using Evdavik.Compiler;

namespace teldarel.data
{
    public class RatingAbsteigendSmooth : RatingFunction
    {
        public RatingAbsteigendSmooth (RatingKennzahl kennzahl ) : base(kennzahl)
        {
            m_best = new Result(-0.5, m_Kennzahl);
            m_worst = new Result(m_Kennzahl.werte.Length + 0.5,  m_Kennzahl);
        }

        protected internal override string CompareString
        {
            get { return ">"; }
        }

        public override RatingFunction.Result Rating(double value, DeltaParam delta)
        {
            if (double.IsNaN(value))
            {
                return new RatingFunction.Result(double.NaN, m_Kennzahl);
            }
            if (value > werte[0])
            {
                return m_best;
            }
            for (int i = 1; i < werte.Length; ++i)
            {
                if (value > werte[i])
                {
                    // Example: werte {10, 5, 0} and value 7.5 give 1 − 0.5 − 2.5/5 = 0. Values
                    // near 5 approach 0.5 and values near 10 approach -0.5, meeting m_best.
                    return new Result(i - 0.5 - (value - werte[i]) / (werte[i - 1] - werte[i]), m_Kennzahl);
                }
            }
            return m_worst;
        }

        /// <summary>
        /// The first and last segments divide by twice their span, and the last segment's base m is
        /// 0.5 lower. The three formats differ only in whether werte[i] is printed as added, left
        /// out or subtracted.
        /// </summary>
        protected override string ResultString(int i)
        {
            double f = 1;
            if (i == 1 || i == werte.Length - 1)
            {
                f = 2;
            }
            double m = i + .5;
            if ( i == werte.Length - 1 )
            {
                m -= .5;
            }
            if ( werte[i] > 0)
            {
                return string.Format(
                    CultureInfo.InvariantCulture,
                    "{0} +{1}/{2} - temp / {2}", 
                    ToDoubleString ( m ), 
                    ToDoubleString(werte[i]),
                    ToDoubleString(f * (werte[i - 1] - werte[i]))
                );
            }
            if ( werte[i] == 0 )
            {
                return string.Format(
                    CultureInfo.InvariantCulture,
                    "{0} - temp / {1}", ToDoubleString(m), ToDoubleString(f * werte[i - 1])
                );
            }
            return string.Format(
                CultureInfo.InvariantCulture,
                "{0} - {1}/{2} - temp / {2}", ToDoubleString(m), ToDoubleString(-werte[i]), ToDoubleString(f * (werte[i - 1] - werte[i]))
            );
        }
    }
}
