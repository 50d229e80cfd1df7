/*
 * Turns a Swap on a credit into a simulation derivative. The constructor precomputes, for each
 * balance year, each leg's payment periods with the credit's residual debt at period start and the
 * calendar year share. Each period is filed under the year in which it ends. CreateStagedAction
 * hands the requested period's slices, together with exchange-rate and rate factors taken from
 * that thread's factor inventory, to SwapDerivatEURAction. In the final settlement year it uses
 * SwapDerivatEURActionFinal instead.
 */
using System;
using System.Collections.Generic;
using norlebex.Risikofaktor;
using Evdavik.Sim;
using norlebex.Divers;
using TS = Evdavik.TimeSeries;

namespace norlebex.KreditSpiegel
{
    /// <summary>
    /// Ab dem ersten Jahr liefert er immer den EUR Saldo des Derivats. Ist die Kreditwaehrung nicht
    /// EUR so werden die Gegenwerte hinzugezaehlt! Dadurch ist der EUR-Saldo mit Wechselkursschwankungen
    /// aufgefuellt, zieht also entsprekend nach oben oder nach unten.
    /// </summary>
    public class SwapDerivatEUR : Derivat
    {
        /// <summary>
        /// Year of the final settlement, or -1 when none applies; with -1 the final branch is not
        /// taken for non-negative periods.
        /// </summary>
        protected Int32 m_finalswapyear;
        protected Kreditphasen m_Kredit;
        protected Int32 m_startswapyear;
        protected Swap m_Swap;
        /// <summary>
        /// Per-year arrays of in-leg and out-leg periods, indexed by the year in which a period
        /// ends.
        /// </summary>
        protected SwapInterval[][] m_swapin;
        protected SwapInterval[][] m_swapout;
        /// <summary>
        /// True when the credit and swap currencies differ; selects Wirkungsposition.
        /// </summary>
        protected bool m_WaehrungsSwap;

        public SwapDerivatEUR(Kreditphasen k, Swap sw, ZinsParam zp, IThreadedFaktoreninventar rf, Int32 MaxYears) : base(rf)
        {
            Name = sw.Bezeichnung;
            m_Kredit = k;
            m_Swap = sw;
            m_WaehrungsSwap = k.kredit.waehrung != sw.Waehrung;

            DateTime aente;
            Int32 i;
            Double rs;

            // One list per balance interval. Periods are indexed by DateToYear of their end, so
            // MaxYears must not exceed Bilanzintervalle.Length.
            List<SwapInterval>[] IntervalsIn = new List<SwapInterval>[zp.Bilanzintervalle.Length];
            List<SwapInterval>[] IntervalsOut = new List<SwapInterval>[zp.Bilanzintervalle.Length];
            for (i = 0; i < zp.Bilanzintervalle.Length; i++)
            {
                IntervalsIn[i] = new List<SwapInterval>();
                IntervalsOut[i] = new List<SwapInterval>();
            }

            DateTime anfang = sw.AnfangWirkung;
            Int32 periodinmonths = sw.PeriodInMonths;
            // Zero is read as 12 months; otherwise AddMonths would not advance anfang and the loop
            // would not end.
            if (periodinmonths == 0) periodinmonths = 12;
            // Walks periods from the swap start until one starts in year MaxYears or later. Only
            // periods starting in year 0 or later and ending before MaxYears are kept.
            while (zp.DateToYear(anfang)<MaxYears)
            {
                aente = anfang.AddMonths(periodinmonths).Subtract(new TimeSpan(1, 0, 0, 0));
                if (zp.DateToYear(anfang)>=0 & zp.DateToYear(aente) < MaxYears)
                {
                    // Periods with no positive residual debt at their start are dropped, so a
                    // repaid credit yields no swap payments.
                    rs = k.Restschuld(anfang, zp);
                    if (rs > 0)
                    IntervalsIn[zp.DateToYear(aente)].Add(new SwapInterval(anfang, zp.DateToYear(anfang), zp.DateToYear(aente),
                                                               Evdavik.Aggr.Kalender.Predefined(sw.Kalender).YearShare(anfang, periodinmonths),
                                                               rs));
                }
                anfang = anfang.AddMonths(periodinmonths);
            }

            // The same walk is repeated for the out-leg with its own period and calendar. Both
            // legs start at the swap start and use the credit's residual debt.
            Int32 periodinmonthsOut = sw.PeriodInMonthsOut;
            if (periodinmonthsOut == 0) periodinmonthsOut = 12;
            anfang = sw.AnfangWirkung;
            while (zp.DateToYear(anfang) < MaxYears)
            {
                aente = anfang.AddMonths(periodinmonthsOut).Subtract(new TimeSpan(1, 0, 0, 0));
                if (zp.DateToYear(anfang) >= 0 & zp.DateToYear(aente) < MaxYears)
                {
                    rs = k.Restschuld(anfang, zp);
                    if (rs > 0)
                        IntervalsOut[zp.DateToYear(aente)].Add(new SwapInterval(anfang, zp.DateToYear(anfang), zp.DateToYear(aente),
                                                                   Evdavik.Aggr.Kalender.Predefined(sw.KalenderOut).YearShare(anfang, periodinmonthsOut),
                                                                   rs));
                }
                anfang = anfang.AddMonths(periodinmonthsOut);
            }

            // The lists become fixed arrays so an action can receive one year's slice directly.
            m_swapin = new SwapInterval[IntervalsIn.Length][];
            m_swapout = new SwapInterval[IntervalsOut.Length][];

            for (i = 0; i < IntervalsIn.Length; i++) m_swapin[i] = IntervalsIn[i].ToArray();
            for (i = 0; i < IntervalsOut.Length; i++) m_swapout[i] = IntervalsOut[i].ToArray();

            // A final settlement year is set only for currency swaps with AbrechnungAll.
            if (sw.AbrechnungAll & k.kredit.waehrung!= sw.Waehrung)
            {
                m_finalswapyear = zp.DateToYear(sw.Ende);
            }
            else
            {
                m_finalswapyear = -1;
            }
            // This start year is passed to KZinsHelper for both legs' rate factors and to the
            // final action.
            m_startswapyear = zp.DateToYear(sw.AnfangWirkung);
        }
        

        /// <summary>
        /// Only the regular stage yields an action; other stages get null. param.period indexes the
        /// per-year arrays, so it must lie within Bilanzintervalle.
        /// </summary>
        public override IAction CreateStagedAction(ActionCreateParam param)
        {
            if (param.stage == StageID.regular)
            {
                // In the final settlement year with a positive nominal, the final action also
                // receives the start year and the nominal; every other year gets the plain
                // periodic action.
                if (param.period == m_finalswapyear && m_Kredit.kredit.nominal > 0)
                {
                    // Exchange-rate and rate factors are built from the factor inventory at
                    // param.thread.
                    return new SwapDerivatEURActionFinal(param.thread, param.alternative, param.period, Wirkungsposition, m_startswapyear, m_Kredit.kredit.nominal, m_swapin[param.period],
                                                         m_swapout[param.period],
                                                         NonEuro.CreateKurs(m_Kredit.kredit.waehrung, m_faktoren[param.thread]),
                                                         NonEuro.CreateKurs(m_Swap.Waehrung, m_faktoren[param.thread]),
                                                         KZinsHelper.KreditZins(m_Swap.SwapZins, m_faktoren[param.thread], m_startswapyear),
                                                         KZinsHelper.KreditZins(m_Swap.SwapZinsOut, m_faktoren[param.thread], m_startswapyear)
                    );
                }
                else
                {
                    return new SwapDerivatEURAction(param.thread, param.alternative, param.period, Wirkungsposition, m_swapin[param.period],
                                                         m_swapout[param.period],
                                                         NonEuro.CreateKurs(m_Kredit.kredit.waehrung, m_faktoren[param.thread]),
                                                         NonEuro.CreateKurs(m_Swap.Waehrung, m_faktoren[param.thread]),
                                                         KZinsHelper.KreditZins(m_Swap.SwapZins, m_faktoren[param.thread], m_startswapyear),
                                                         KZinsHelper.KreditZins(m_Swap.SwapZinsOut, m_faktoren[param.thread], m_startswapyear)
                    );
                }
            }
            return null;
        }

        public override String Description
        {
            get
            {
                // Lists each year's in-leg and out-leg periods, followed by the rate, both
                // currencies, the start and final years and the currency-swap flag, joined with
                // CRLF.
                List<String> desc = new List<string>
                                        {
                                            "Name=" + this.Name, 
                                            "Zahlungen:", 
                                            "Swap-In:"
                                        };
                String tab = "\t";
                for (Int32 i = 0; i < m_swapin.Length; i++)
                {
                    desc.Add(tab + "Jahr:" + i.ToString());
                    for (Int32 j = 0; j < m_swapin[i].Length; j++)
                        desc.Add(tab+tab+m_swapin[i][j].ToString());
                }
                desc.Add("Swap-Out:");
                for (Int32 i = 0; i < m_swapout.Length; i++)
                {
                    desc.Add(tab + "Jahr:" + i.ToString());
                    for (Int32 j = 0; j < m_swapout[i].Length; j++)
                        desc.Add(tab + tab + m_swapout[i][j].ToString());
                }
                desc.Add(String.Format("Swapzins=\t{0}", m_Swap.SwapZins));
                desc.Add("Kreditwaehrung=\t" + m_Kredit.kredit.waehrung);
                desc.Add("Instrumentwaehrung=\t" + m_Swap.Waehrung);
                desc.Add(String.Format("StartSwapYear=\t{0}", m_startswapyear));
                desc.Add(String.Format("FinalSwapYear=\t{0}", m_finalswapyear));
                desc.Add(String.Format("Waehrungsswap=\t{0}", m_WaehrungsSwap));
                return String.Join("\r\n", desc.ToArray());
            }
        }

        protected override String Wirkungsposition
        {
            get
            {
                // Currency swaps book to a different position than plain rate swaps.
                if (!m_WaehrungsSwap) return "Derivatenwirkung";
                return "DerivatenWirkungAO";
            }
        }
    }
}
