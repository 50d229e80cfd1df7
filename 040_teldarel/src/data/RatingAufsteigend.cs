/*
 * Grades a value against ascending thresholds werte. At or below werte[0] gives the best result,
 * at or below the first later werte[i] gives grade i − 1, and anything else gives the worst; NaN
 * gives a NaN grade.
 */
using Evdavik.Compiler;

namespace teldarel.data
{
    public class RatingAufsteigend : RatingFunction
    {

        public RatingAufsteigend ( RatingKennzahl kennzahl ) : base(kennzahl)
        {
        }

        protected internal override string CompareString
        {
            get { return "<="; }
        }

        public override RatingFunction.Result Rating(double value, DeltaParam delta)
        {
            if (double.IsNaN(value))
            {
                return new RatingFunction.Result(double.NaN, m_Kennzahl);
            }
            if (value <= werte[0])
            {
                return m_best;
            }
            for (int i = 1; i < werte.Length; ++i)
            {
                // Example: werte {0, 5, 10} and value 3 give grade 0.
                if (value <= werte[i])
                {
                    return new RatingFunction.Result(i - 1, m_Kennzahl);
                }
            }
            return m_worst;
        }
    }
}
