/*
 * Computes a company value by the VC method as the sum of three parts: the discounted exit price
 * in the terminal year, the discounted payouts up to that year, and an equity adjustment that is
 * zero unless the valuation is risk-adjusted. The constructor stores the AC parameters, sets up a
 * risk-amount holder from a factory delegate, and evaluates one WACC for the terminal year, which
 * the computed discount-factor branch of the exit price then reads. Without simulation results the
 * parts and the total are NaN. DetailLines lists the parts under translated labels and ends with
 * the total.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using norlebex.KreditSpiegel;
using norlebex.Massnahmen;
// using teldarel.Risikofaktor;
using norlebex.Risikofaktor;
using Evdavik;
using Evdavik.Aggr;
// using Evdavik.Aggr.Dokument;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Fluctuation;
using Evdavik.Formatting;
// using Evdavik.Formatting.Style;
// (Key is a type, not a namespace) using Evdavik.Key;
using Evdavik.Properties;
using Evdavik.Sim;
// using Validation;

namespace norlebex.UWert
{
    public class UWEndwert : UW_FK
    {
        /// <summary>
        /// WACC for this mix's simulation results at the terminal year. It is fixed once in the
        /// constructor and read only by the DiskontFaktorComputed branch of UWEndwertGrundwert.
        /// </summary>
        private readonly double m_wacc0;
        private readonly ACParam ac;

        public UWEndwert(UWDocument doc, int mix)
            : base(doc, mix)
        {
            ac = doc.ACParam;
            // The risk amounts are supplied through a delegate; the third Risikomengen argument is
            // true only for mix 2.
            m_ekb = new XRisikomengen(() => { return new Risikomengen(doc, m_sra, mix == 2); });
            WACC waccCompute = WACC.CreateWACC(doc, mix, u, doc.Wachstum, Planungen.Length);
            // The rate is evaluated once, with the alternative simulation results of this mix and
            // the terminal year, so later valuations reuse it unchanged.
            m_wacc0 = waccCompute.wacc(new WACCParamPerSimYear(doc.SimResultAlternative(mix), m_ekb, doc.UWParameter.Endwert.Year));
        }

        public override IEnumerable<UWLine> DetailLines()
        {
            var ret = new List<UWLine>();
            ILocalizeString tr = Evdavik.Services._CentralServices.Translator(Central.Instance);
            // Without simulation only the total line is added, and it shows NaN because
            // UWEndwertGrundwert returns NaN in that case.
            if (m_sra.Simulated)
            {
                double ep;
                Result r = m_sra.Result(Positionen.EndwertPreis, u.Endwert.Year);
                // A missing exit-price result still yields an "Exitpreis" line, with NaN, but no
                // mean or quantile line.
                if (r == null)
                    ep = double.NaN;
                else
                {
                    ep = r.mw;
                    // With the manual quantile method the first line shows the quantile: level
                    // 0.05 formats as "5% QuantilExitpreis". The following "Exitpreis" line still
                    // shows the mean.
                    if (u.Endwert.PESimBewertMethode == RisikoprofilMethode.BewertMethod.QuantilNiveauManual)
                        ret.Add(new UWLine(string.Format("{0:0.#%} QuantilExitpreis", u.Endwert.PESimQuantilNiveau), r.Quantilwert(u.Endwert.PESimQuantilNiveau)));
                    else
                        ret.Add(new UWLine("MW Exitpreis", r.mw));
                }
                // The three part lines below add up to the total shown last.
                ret.Add(new UWLine("Exitpreis", ep));
                ret.Add(new UWLine("  " + tr["VC.ExitPreisInT"], UWEndwertGrundwert()));
                ret.Add(new UWLine("+ " + tr["VC.WertDerAusschuettungenBisT"], UWEndwertAusschuettung()));
                ret.Add(new UWLine("+ " + tr["VC.NotwendigesEigenkapitalIn t=0"], UWEndwertAusstattung()));
            }
            ret.Add(new UWLine(tr["VC.UnternehmenswerteNachVC-Methode"], Unternehmenswert()) { style = "result" });
            return ret;
        }
        /// <summary>Name der Bewertungsmethode</summary>
        public override string Label()
        { return "UWert-VC"; }
        /// <summary>
        /// A NaN in any part makes the total NaN.
        /// </summary>
        public override double Unternehmenswert()
        {
            return UWEndwertGrundwert() + UWEndwertAusstattung() + UWEndwertAusschuettung();
        }

        public double UWEndwertAusschuettung() => UWEndwertAusschuettung(out _, out _);

        /// <summary>The payouts' value with its two parts: sicher the fixed payouts', unsicher the uncertain ones' (NaN when a year's result is missing).</summary>
        public double UWEndwertAusschuettung(out double sicher, out double unsicher)
        {
            // Both parts start at zero and are accumulated year by year; without simulation both
            // outputs and the result are NaN.
            sicher = unsicher = 0;
            if (!m_sra.Simulated)
                return sicher = unsicher = double.NaN;
            double ausch0 = 0;
            double ln;
            DiskontConstant dic = new DiskontConstant(1d + u.rlz);
            for (int t = 0; t < u.Endwert.Year; t++)
            {
                // Past the plan years ausch0 keeps the last plan year's fixed payout, so that
                // payout is carried forward. With no plans it stays 0.
                if (t < Planungen.Length)
                    ausch0 = Planungen[t][Positionen.FesteAusschuettung];
                // The fixed payout is weighted by the probability of the AC condition in year t.
                // The weight is 1 when no condition is set or no likeliness is available.
                if (!ac.IsAbortEmpty)
                {
                    Evdavik.Sim.Likeliness l = m_sra.Likeliness(ac.AbortCondition, t);

                    if (l == null)
                        ln = 1;
                    else
                        ln = l.Probability;
                }
                else
                    ln = 1;
                // The fixed part is discounted at the constant rate 1+rlz stepped to t, while the
                // uncertain part below uses an equity-cost discount stepped to t+1.
                dic.StepTo(t);
                // den risikolosen Anteil bis jetzt
                sicher += dic.Diskont(ausch0 * ln);
                Result r = m_sra.Result(Positionen.unsichereAusschuettung, t);
                // If any year lacks an uncertain-payout result, unsicher and the return value
                // become NaN, and sicher keeps only its partial sum.
                if (r == null)
                    return unsicher = double.NaN;
                // The equity-cost discounter is rebuilt every year and stepped from its start to
                // t+1.
                IDiskont di = DiskontEKK.CreateDiskont(u.EKK(), m_sra, u.rlz);
                di.StepTo(t + 1);
                // die Anteile jeder einzelnen Jahres
                // betrachten
                unsicher += di.Diskont(r.mw);
            }
            return sicher + unsicher;
        }
        public double UWEndwertAusstattung()
        {
            // Only when Risikogerecht is set: equity minus the one-year risk amount of period 0.
            if (u.Endwert.Risikogerecht)
                return eigenkapital - EKB.EinjahresRisikomenge(0);
            return 0;
        }

        /// <summary>
        /// Grundwert = Endwert bei VC-Bewertung. 
        /// Formel (8.5)
        /// </summary>
        /// <returns>Grundwert im Endwert->year.
        /// Wenn keine Simulationsergebnisse verfügbar sind, gibt er NaN zurück.</returns>
        public double UWEndwertGrundwert()
        {
            if (m_sra.Simulated)
            {
                Result r = m_sra.Result(Positionen.EndwertPreis, u.Endwert.Year);
                if (r == null)
                    return double.NaN;
                // year is one past the terminal year. For example, with Endwert.Year 4 the
                // quantile branch divides by (1+rlz)^5, while the General branch steps its
                // constant discount only to year-1.
                int year = u.Endwert.Year + 1;
                Risikomass risikomass;
                switch (u.Endwert.PESimBewertMethode)
                {
                    case RisikoprofilMethode.BewertMethod.General:
                        SAQRisikoprofil ksr = new SAQRisikoprofil(u, m_doc);
                        // The safety-equivalent deduction shrinks with time: with year 5 and
                        // Zeitparameter 0.5 it is divided by about 2.236.
                        double abschl = ksr.SEAbschlag(r, year - 1) / Math.Pow(year, u.Endwert.Zeitparameter);
                        DiskontConstant dy = new DiskontConstant(1d + u.rlz);
                        dy.StepTo(year - 1);
                        return dy.Diskont(ksr.SEquivalence(r.mw, abschl));
                    case RisikoprofilMethode.BewertMethod.DiskontEigenkapital:
                        IDiskont di = DiskontEKK.CreateDiskont(u.EKK(), m_sra, u.rlz);
                        di.StepTo(year);
                        return di.Diskont(r.mw);
                    case RisikoprofilMethode.BewertMethod.QuantilNiveauManual:
                        // Example: with rlz 0.02 and year 5 the chosen quantile is divided by
                        // 1.02^5, about 1.104.
                        return r.Quantilwert(u.Endwert.PESimQuantilNiveau) / Math.Pow(1.0 + u.rlz, year);
                    case RisikoprofilMethode.BewertMethod.Variationskoeffizient:
                        risikomass = Risikomass.CreateRisikomass(u.Risikomass);
                        // This branch returns no discounted value. It returns the diversified risk
                        // amount less the weighted correction, floored at zero, as a fraction of
                        // the mean exit price.
                        return Math.Max(0, (1.0 - u.Diversifikationsfaktor) * risikomass.Risikomenge(r, u.Niveau) - u.Diversifikationsfaktor * risikomass.Korrektur(r)) / r.mw;
                    case RisikoprofilMethode.BewertMethod.DiskontFaktorComputed:
                    case RisikoprofilMethode.BewertMethod.DiskontFaktorManual:
                        double n;
                        double exnet;
                        // The computed variant uses the WACC fixed in the constructor; the manual
                        // variant reads its rate from the terminal-value parameters.
                        if (u.Endwert.PESimBewertMethode != RisikoprofilMethode.BewertMethod.DiskontFaktorManual)
                            n = m_wacc0;
                        else
                            n = u.Endwert.PESimDiskontFaktManual;
                        // A negative mean switches the base from 1+n to 1+2rlz-n. With rlz 0.02, n
                        // 0.08 and year 5, a positive mean is divided by 1.08^5, about 1.469, and
                        // a negative one by 0.96^5, about 0.815.
                        if (r.mw < 0)
                            exnet = Math.Pow(1 + 2.0 * u.rlz - n, year);
                        else
                            exnet = Math.Pow(1 + n, year);
                        return r.mw / exnet;
                }
            }
            // Reached without simulation and for any method not matched by the switch.
            return double.NaN;
        }
    }
}
