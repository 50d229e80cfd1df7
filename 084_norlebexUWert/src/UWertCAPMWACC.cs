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
	public class UWertCAPMWACC : UWertCAPM, ICompute
    {
        /// <summary>
        /// Errechneter Wert.
        /// </summary>
        protected double m_wacc;
        protected WACC m_wacccompute;
        protected IWACCParameter m_waccparamater;
        /// <summary>
        /// Wird an das angefügt, womit die mit negativen Zahlungen in der Überschussphase behandelt werden
        /// </summary>
        protected double m_zinskorrektur;

        /// <summary>
        /// Gibt die Diskontierungsfaktor für Endwert(TV) zurück. Die Diskontierungsfaktor der den Formel (9.3) 
        /// entspricht, obwohl die Formel mehr generalisiert ist. 
        /// </summary>
        /// <returns>WACC, bei negativer Zahlung in BeginPhase2 um die Zinskorrektur erhöht</returns>
        protected override double Diskont2()
        {
            // A negative payment at BeginPhase2 raises the terminal rate by the correction,
            // matching the per-year handling in Initialize.
            double d2 = m_wacc;
            if (m_zahlungen[m_Lengths.BeginPhase2] < 0)
                d2 += m_zinskorrektur;
            return d2;
        }
        public UWertCAPMWACC(WACC wacccompute, IWACCParameter Waccparam, double zinskorrektur)
        {
            m_wacccompute = wacccompute;
            m_waccparamater = Waccparam;
            m_zinskorrektur = zinskorrektur;
        }
        public double ComputeTarget(IVariable var)
        {
            // The parameter variable is ignored; the WACC is recomputed from the stored parameters
            // on each call.
            Initialize(m_wacccompute.wacc(m_waccparamater));
            return UW();
        }

        public void Initialize(double wacc)
        {
            m_wacc = wacc;
            double v = 1 + m_wacc;
            // Two cumulative products are kept in step, one with and one without the correction,
            // and each year picks by the sign of its payment. Example: wacc 0.08, correction 0.02
            // gives 1.08 or 1.10 in year 0.
            double v2 = v + m_zinskorrektur;
            double diskbsneg = 1.0;
            double diskbs = 1.0;
            for (int t = 0; t <= m_Lengths.BeginPhase2; t++)
            {
                diskbs *= v;
                diskbsneg *= v2;
                // A negative payment gets the full corrected compounding over all earlier years,
                // not just one corrected period.
                if (m_zahlungen[t] < 0)
                    m_diskont[t] = diskbsneg;
                else
                    m_diskont[t] = diskbs;
            }
        }
    }
}
