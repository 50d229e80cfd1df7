/*
 * Computes one year's swap payment in EUR from the precomputed periods of both legs. Each in-leg
 * period adds its interest and each out-leg period subtracts it.
 */
using System;
using norlebex.Risikofaktor;
using Evdavik.Sim;
using Evdavik.TimeSeries;

namespace norlebex.KreditSpiegel
{
    public class SwapDerivatEURAction : DerivatAction
    {
        protected IKurs m_InstrumentWaehrung;
        protected IKurs m_KreditWaehrung;
        protected SwapInterval[] m_swapin;
        protected SwapInterval[] m_swapout;
        /// <summary>
        /// Rate factors indexed by year; Zahlung reads both at its year argument.
        /// </summary>
        protected Evdavik.TimeSeries.IRisikofaktor m_SwapZinsIn;
        protected Evdavik.TimeSeries.IRisikofaktor m_SwapZinsOut;

        public SwapDerivatEURAction(Int32 thread, Int32 alternative, Int32 year, String wirkungsposition,
                                    SwapInterval[] swapin, SwapInterval[] swapout,
                                    IKurs KreditWahrung, IKurs InstrumentWaehrung,
                                    Evdavik.TimeSeries.IRisikofaktor SwapZinsIn, Evdavik.TimeSeries.IRisikofaktor SwapZinsOut)
            : base(new Competence(year,alternative,thread), wirkungsposition)
        {
            m_swapin = swapin;
            m_swapout = swapout;
            m_KreditWaehrung = KreditWahrung;
            m_InstrumentWaehrung = InstrumentWaehrung;
            m_SwapZinsIn = SwapZinsIn;
            m_SwapZinsOut = SwapZinsOut;
        }

        /// <summary>
        /// For each period, the residual debt goes from credit currency to EUR and into swap
        /// currency at the start year. It is multiplied by the year share and the leg's rate for
        /// year, then converted to EUR at the end year. Ignoring currency, 1,000,000 × 0.5 × 0.03 =
        /// 15,000.
        /// </summary>
        public override double Zahlung(Int32 year)
        {
            Double a;
            Double result = 0;
            foreach (SwapInterval si in m_swapin)
            {
                a = m_KreditWaehrung.ConvertToEUR(si.RestschuldAnfangKreditwaehrung, si.startyear);
                a = m_InstrumentWaehrung.ConvertFromEUR(a, si.startyear) * (si.LengthInYears * m_SwapZinsIn[year]);
                a = m_InstrumentWaehrung.ConvertToEUR(a, si.endyear);
                result = result + a;
            }
            foreach (SwapInterval si in m_swapout)
            {
                a = m_KreditWaehrung.ConvertToEUR(si.RestschuldAnfangKreditwaehrung, si.startyear);
                a = m_InstrumentWaehrung.ConvertFromEUR(a, si.startyear) * (si.LengthInYears * m_SwapZinsOut[year]);
                a = m_InstrumentWaehrung.ConvertToEUR(a, si.endyear);
                result = result - a;
            }
            return result;
        }
    }
}
