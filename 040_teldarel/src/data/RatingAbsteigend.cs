/*
 * Grades a value against descending thresholds werte. Above werte[0] gives the best result, above
 * the first lower werte[i] gives grade i − 1, and anything else gives the worst; NaN gives a NaN
 * grade.
 */
using Evdavik.Compiler;

namespace teldarel.data
{
    public class RatingAbsteigend : RatingFunction
    {
        public RatingAbsteigend ( RatingKennzahl kennzahl ) : base(kennzahl)
        {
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
                // Example: werte {10, 5, 0} and value 7 give grade 0.
                if (value > werte[i])
                {
                    return new RatingFunction.Result(i - 1, m_Kennzahl);
                }
            }
            return m_worst;
        }
    }
}
