using Evdavik.Aggr;
using static Evdavik.Aggr.ZielwertSuche;

namespace norlebex.UWert
{
    /// <summary>
	/// Bewertung von particularrisiko Komponente bereinigten Zahlungen und Berücksichtigung des systematischen Risikos
	/// in dem Diskontierungsfaktor. Muß im Vorhinein der dazugehörige Diskontierungsfaktor errechnet werden.
	/// </summary>
	/// <remarks>
	/// Formel (7.7) und (7.8).
	/// </remarks>
	public class UWertCAPMEKKZ : UWertCAPM, ICompute
    {
        /// <summary>
        /// Eigenkapitalkosten hier in Prozent (im Gegensatz zu UWert)
        /// </summary>
        protected double m_ekkz;

        /// <summary>
        /// Gibt die Diskontierungsfaktor für Endwert(TV) zurück. Die Diskontierungsfaktor der den Formel (9.3) 
        /// entspricht, obwohl die Formel mehr generalisiert ist. 
        /// </summary>
        /// <returns>Eigenkapitalkosten</returns>
        protected override double Diskont2()
        {
            // The same equity cost rate is used for the detailed years and the terminal value.
            return m_ekkz;
        }

        public double ComputeTarget(IVariable var)
        {
            // Used in a target value search: the variable is assumed to be an EKKBeta, and each
            // call recomputes the discount factors from its equity cost.
            Initialize(((EKKBeta)var).Eigenkapitalkosten(null));
            return UW();
        }
        public void Initialize(double ekkz)
        {
            m_ekkz = ekkz;
            double v = 1 + ekkz;
            double diskbs = 1.0;
            // Factors are cumulative, m_diskont[t] = (1+ekkz)^(t+1), so year 0 is already
            // discounted one period; e.g. ekkz 0.1 gives 1.1, 1.21, 1.331.
            for (int t = 0; t <= m_Lengths.BeginPhase2; t++)
            {
                diskbs *= v;
                m_diskont[t] = diskbs;
            }
        }
    }
}
