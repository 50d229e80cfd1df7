/*
 * Values a company from the simulated distribution of the risk-profile position. The constructor
 * wraps a factory for the risk quantities and builds one terminal discount rate per simulated
 * year: the WACC of that year minus the risk-free rate u.rlz. Unternehmenswert is a base value
 * plus an endowment term. The base value uses one of several methods chosen by PESimBewertMethode:
 * certainty equivalence, discounting at the equity cost rate, a manual quantile, a risk-measure
 * ratio, or a manual or WACC-based discount factor. Without simulation or without a result the
 * base value is NaN.
 */
using System;
using System.Linq;
using System.Collections.Generic;
// using teldarel.stat;
using Evdavik;
using Evdavik.Services;
using Evdavik.Properties;
using Evdavik.Formatting;
using Evdavik.Documents;
using norlebex.UWert.Description;
using Investigator;
using Evdavik.DropZone;

namespace norlebex.UWert
{
    public class UWRisikoprofil : UW_FK
    {
        IDiskont m_waccTV;


        public UWRisikoprofil(UWDocument doc, int mix) : base(doc, mix)
        {
			// The flag passed to Risikomengen is true only when mix is 2.
			m_ekb = new XRisikomengen(() => new Risikomengen(doc, m_sra, (mix == 2)));

            WACC wacc = WACC.CreateWACC(doc, mix, u, doc.Wachstum, Planungen.Length);
           


            var DFwertTV = new double[m_sra.Lengths.Total];
            for (int i = 0; i < DFwertTV.Length; i++)
                DFwertTV[i] = wacc.wacc(new WACCParamPerSimYear(doc.SimResultAlternative(mix), m_ekb, i)) - u.rlz;
            m_waccTV = new DiskontWACC( DFwertTV, u.ZinskorrekturWACC);
        }
        public override IEnumerable<UWLine> DetailLines()
        {
            var l = new List<UWLine>();
            var c = Central.Instance.Translator();
            
            // The component rows are listed only for simulated runs; otherwise only the result row
            // is shown.
            if (m_sra.Simulated)
            {
                Evdavik.Sim.Result rslt = m_sra.Result(Positionen.Risikoprofil, -1);
                // A missing distribution gives a NaN row instead of a failure; the manual-quantile
                // method shows the quantile at the chosen level, and the other methods show the
                // mean.
                if (rslt == null)
                    l.Add(new UWLine(c["VC.RisikoprofilMW"], double.NaN));
                else if (u.Risikoprofil.PESimBewertMethode == RisikoprofilMethode.BewertMethod.QuantilNiveauManual)
                    l.Add(new UWLine(string.Format("{0:0.#%} {1}", u.Risikoprofil.PESimQuantilNiveau, c["VC.RisikoprofilQuantil"]), rslt.Quantilwert(u.Risikoprofil.PESimQuantilNiveau)));
                else l.Add(new UWLine(c["VC.RisikoprofilMW"], rslt.mw));
                l.Add(new UWLine("  " + c["VC.RisikoprofilGrundwert"], UWRisikoprofilGrundwert()));
                l.Add(new UWLine("+ " + c["VC.Risikoprofilausstattung"], UWRisikoprofilAusstattung()));
            }
            UWLine line = new UWLine(c["VC.RisikoprofilMethode"], Unternehmenswert());
            line.style = "result";

            l.Add(line);
            // With personal tax enabled, a second result row gives the value scaled by the company
            // share.
            if (u.PersoenlicheSteuer.Enabled)
            {
                line = new UWLine(c["VC.UnternehmenswertRisikoprofilPSlSteuer-Ansatz"], Unternehmenswert() * u.PersoenlicheSteuer.UnternehmensAnteil);
                line.style = "result";

                l.Add(line);
            }
            return l;
        }
        public override string Label()
        {
            return Central.Instance.Translator()["VC.Risikoprofil"];
        }

        public override double Unternehmenswert()
        {
            return UWRisikoprofilGrundwert() + UWRisikoprofilAusstattung();
        }

        public double UWRisikoprofilAusstattung()
        {
            // Only for a risk-based setup: equity minus the one-year risk quantity at index 0.
            // Example: equity 500 and risk quantity 300 give 200; otherwise 0.
            if (u.Risikoprofil.Risikogerecht)
                return eigenkapital - EKB.EinjahresRisikomenge(0);
            else
                return 0;
        }

        public double UWRisikoprofilGrundwert() // uncertaintyTerminalValue
        {
            if (m_sra.Simulated)
            {
                var dist = m_sra.Result(Positionen.Risikoprofil);
                if (dist == null)
                    return double.NaN;
                // The discount-based methods below step their discount to the start of phase 2.
                int year = m_sra.Lengths.BeginPhase2;
                switch (u.Risikoprofil.PESimBewertMethode)
                {
                    case RisikoprofilMethode.BewertMethod.General:
                        {
                            SAQRisikoprofil za = new SAQRisikoprofil(u, m_doc);
                            return za.SEquivalence(dist.mw, za.SEAbschlag(dist, m_sra.Lengths.BeginPhase2));
                        }
                    case RisikoprofilMethode.BewertMethod.DiskontEigenkapital:
                        {

                            var d = DiskontEKK.CreateDiskont(u.EKK(), m_sra, u.rlz);
                            d.StepTo(year);
                            var rlz = new DiskontConstant(1 + u.rlz);
                            rlz.StepTo(year);

                            // Divides the mean by the equity factor minus the risk-free factor
                            // plus 1. Example: factors 1.08 and 1.03 give a divisor of 1.05, so a
                            // mean of 105 becomes 100.
                            return (dist.mw / ( d.CurrentDiskontFaktor(dist.mw) - rlz.CurrentDiskontFaktor(dist.mw) + 1));
                        }
                    case RisikoprofilMethode.BewertMethod.QuantilNiveauManual:
                        {
                            return dist.Quantilwert(u.Risikoprofil.PESimQuantilNiveau);
                        }
                    case RisikoprofilMethode.BewertMethod.Variationskoeffizient:
						Risikomass riskVC = Risikomass.CreateRisikomass( u.Risikomass );
						// Weighs the risk quantity at level u.Niveau against its correction by the
						// diversification factor, floors the result at 0 and divides by the mean.
						// Example: factor 0.2, quantity 50, correction 10 give 0.8×50 − 0.2×10 =
						// 38; with mean 100 the result is 0.38.
						return System.Math.Max( 0, ( 1 - u.Diversifikationsfaktor ) * riskVC.Risikomenge( dist, u.Niveau )  - u.Diversifikationsfaktor * riskVC.Korrektur( dist ) ) / dist.mw;
                    case RisikoprofilMethode.BewertMethod.DiskontFaktorManual:
                    case RisikoprofilMethode.BewertMethod.DiskontFaktorComputed:
                    {
                        IDiskont diskont; 
                       
                        // The manual variant uses a constant factor with u.rlz; the computed
                        // variant reuses the per-year WACC discount the constructor built.
                        if (u.Risikoprofil.PESimBewertMethode == RisikoprofilMethode.BewertMethod.DiskontFaktorManual)
                           diskont = new DiskontConstant1Neg(u.Risikoprofil.PESimDiskontFaktManual, u.rlz);
                        else
                           diskont = m_waccTV;
                        diskont.StepTo(year);
                        return diskont.Diskont(dist.mw);
                    }

                }
            }
            // Reached when the run is not simulated or the method matches no case.
            return double.NaN;
        }
    }
}
