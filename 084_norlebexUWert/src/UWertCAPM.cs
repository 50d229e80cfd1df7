using Evdavik.Aggr;
using static Evdavik.Aggr.ZielwertSuche;
using System;

namespace norlebex.UWert
{

    /// <summary>
	/// Bewertung von particularrisiko Komponente bereinigten Zahlungen und Berücksichtigung des systematischen Risikos
	/// in dem Diskontierungsfaktor. Muß im Vorhinein der dazugehörige Diskontierungsfaktor errechnet werden.
	/// </summary>
	/// <remarks>
	/// Formel (7.7) und (7.8).
	/// </remarks>
	public abstract class UWertCAPM
    {
        /// <summary>
        ///  || Restriktiv|| Phase1 || Phase 2||: 0-begin2-letzepartfindung
        /// </summary>
        protected double[] m_diskont;
        /// <summary>
        /// Fremdkapitalzins
        /// </summary>
        protected double m_korrekturFremdkapital;
        /// <summary>
        /// t in Formel (7.8) und Punkt t im Diskonteringsfaktor.
        /// </summary>
        protected Lengths m_Lengths;
        /// <summary>
        /// Wachstumsrate im Stationären Phase
        /// </summary>
        protected double m_wachstumsrate2;
        /// <summary>
        /// Die Unternehmenswertsplan, du kannst auch die Eigenkapital und Ausschüttung verwenden, solange du die selbe Rechnung für ein Jahr 
        /// verwendest.
        /// </summary>
        protected double[] m_zahlungen;

        /// <summary>
        /// Gibt die Diskontierungsfaktor für Endwert(TV) zurück. Die Diskontierungsfaktor der den Formel (9.3) 
        /// entspricht, obwohl die Formel mehr generalisiert ist. 
        /// </summary>
        /// <returns>Diskontierungsfaktor für den Endwert</returns>
        protected abstract double Diskont2();
        protected UWertCAPM()
        {
        }

        /// <summary>
        /// Endwert der stationären Phase: <code>Zahlungen[BeginPhase2]/(Diskont[BeginPhase2]*(diskont2-wachstumsrate2))</code>
        /// </summary>
        /// <returns>Endwert/diskont im Jahre m_BeginPhase2, NaN falls diskont2 nicht größer als wachstumsrate2 ist</returns>
        public double TV()
        {
            // The stationary phase formula needs the discount rate to exceed growth; otherwise the
            // terminal value is NaN and so is UW.
            double p2 = Diskont2() - m_wachstumsrate2;
            if (p2 <= 0)
                return double.NaN;
            // Dividing by m_diskont at BeginPhase2 brings the terminal value back to t=0; the
            // payment at BeginPhase2 is used as the first stationary-phase payment.
            return m_zahlungen[m_Lengths.BeginPhase2] / (m_diskont[m_Lengths.BeginPhase2] * p2);
        }
        /// <summary>
        /// Bewertet die Ergebnisse nach CAPM.
        /// </summary>
        /// <returns>Unternehmenswert</returns>
        public double UW()
        {
            double s1 = 0;
            // Only years before BeginPhase2 are summed directly; BeginPhase2 itself enters only
            // through TV.
            for (int t = 0; t < m_Lengths.BeginPhase2; t++)
                s1 += m_zahlungen[t] / m_diskont[t];
            // The debt correction is subtracted once from the total, not per year.
            return s1 + (TV() - m_korrekturFremdkapital);
        }
        /// <summary>
        /// Must run before Initialize, which fills m_diskont up to BeginPhase2.
        /// </summary>
        public void InitializeOnce(Lengths Lengths, double[] Zahlungen, double Wachstumsrate2, double korrekturFremdkapital)
        {
            // At least BeginPhase2 + 1 payments are required because TV reads the payment at index
            // BeginPhase2.
            if (Zahlungen.Length - 1 < Lengths.BeginPhase2)
                throw new ArgumentException("weniger Zahlungen, als LängePhase0+LängePhase1+1");
            m_Lengths = Lengths;
            // The array is kept by reference, so later changes by the caller affect UW.
            m_zahlungen = Zahlungen;
            m_wachstumsrate2 = Wachstumsrate2;
            m_korrekturFremdkapital = korrekturFremdkapital;
            // Discount factors are left at zero until a subclass Initialize runs; UW before that
            // divides by zero.
            m_diskont = new double[m_zahlungen.Length];
        }
    }
}
