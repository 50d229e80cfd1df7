/*
 * Values a company from a simulated risk-profile result. The value is a base value derived from
 * the simulated payment distribution, plus an equipment term equal to equity minus the one-year
 * risk amount. Create picks the subclass by the configured valuation method, and each subclass
 * supplies only UWGrundwert. DetailLines lists the pieces for display with translated labels.
 */
using System;
using System.Collections.Generic;
using Evdavik.Aggr;
using Evdavik.Services;
using norlebex.UWert;
using Evdavik.Sim;

namespace norlebex.UWert
{
    public abstract class UWRisikoprofil_ : UW_FK
    {
        public UWRisikoprofil_(UWDocument doc, int mix): base(doc, mix) 
        {
            // m_ekb receives a factory that builds Risikomengen for this document and simulation
            // result, with mix == 2 passed as a flag.
            m_ekb = new XRisikomengen(()=>new Risikomengen(doc, m_sra, mix==2));
        }

        public static UWRisikoprofil_ Create(UWDocument doc, int mix)
        {
            switch(doc.UWParameter.Risikoprofil.PESimBewertMethode)
            {
                case RisikoprofilMethode.BewertMethod.DiskontEigenkapital: return new UWRisikoprofilDiskontEigenkapital(doc, mix);
                case RisikoprofilMethode.BewertMethod.DiskontFaktorComputed: return new UWRisikoprofilDiskontWACC(doc, mix);
                case RisikoprofilMethode.BewertMethod.General: return new UWRisikoprofilSAQ(doc, mix);
                case RisikoprofilMethode.BewertMethod.QuantilNiveauManual: return new UWRisikoprofilQuantilNiveauManual(doc, mix);
            }
            // Any method other than the four listed throws NotSupportedException.
            throw new NotSupportedException();
        }

        public abstract double UWGrundwert(Evdavik.Sim.Result zahlung);

        public override IEnumerable<UWLine> DetailLines()
        {
            List<UWLine> lines = new List<UWLine>();
            var lang = Evdavik.Central.Instance.Translator();
            // The mean or quantile, base value and equipment lines appear only after the
            // simulation has run; a missing result shows NaN. The quantile label formats the level
            // as a percentage, so 0.995 becomes 99.5%.
            if (m_sra.Simulated)
            {
                Evdavik.Sim.Result r = m_sra.Result(Positionen.Risikoprofil);
                if (r == null) lines.Add(new UWLine(lang["VC.RisikoprofilMW"], double.NaN));
                else if (UWParameter.Risikoprofil.PESimBewertMethode == RisikoprofilMethode.BewertMethod.QuantilNiveauManual) lines.Add(new UWLine(string.Format("{0:0.#%} {1}", UWParameter.Risikoprofil.PESimQuantilNiveau, lang["VC.RisikoprofilQuantil"]), r.Quantilwert( UWParameter.Risikoprofil.PESimQuantilNiveau)));
                else lines.Add(new UWLine(lang["VC.RisikoprofilMW"], r.mw));
                lines.Add(new UWLine("  " + lang["VC.RisikoprofilGrundwert"], UWRisikoprofilGrundwert()));
                lines.Add(new UWLine("+ " + lang["VC.Risikoprofilausstattung"], UWRisikoprofilAusstattung()));
            }

            lines.Add(new UWLine(lang["VC.RisikoprofilMethode"], Unternehmenswert()) { style = "result" });

            // When personal tax is enabled, an extra line scales the value by the company share.
            if (UWParameter.PersoenlicheSteuer.Enabled) lines.Add(new UWLine(lang["VC.UnternehmenswertRisikoprofilPSlSteuer-Ansatz"], Unternehmenswert() * UWParameter.PersoenlicheSteuer.UnternehmensAnteil) { style = "result" });
            return lines;
        }

        public override string Label()
        {
            return Evdavik.Central.Instance.Translator()["VC.Risikoprofil"];
        }

        public override double Unternehmenswert()
        {
            return UWRisikoprofilGrundwert() + UWRisikoprofilAusstattung();
        }

        public double UWRisikoprofilAusstattung()
        {
            // For a risk-appropriate setup this is equity minus the year-0 one-year risk amount;
            // otherwise it is 0.
            if (UWParameter.Risikoprofil.Risikogerecht) return eigenkapital - EKB.EinjahresRisikomenge(0);
            return 0;
        }

        public double UWRisikoprofilGrundwert()
        {
            // Returns NaN whenever the simulation has not run or the risk-profile result is
            // missing, which makes Unternehmenswert NaN too.
            if( m_sra.Simulated)
            {
                Evdavik.Sim.Result zahlung = m_sra.Result(Positionen.Risikoprofil);
                if (zahlung == null) return double.NaN;
                return UWGrundwert(zahlung);
            }

            return double.NaN;
        }

    }

    public class UWRisikoprofilSAQ : UWRisikoprofil_
    {
        SAQRisikoprofil m_saq;

        public UWRisikoprofilSAQ(UWDocument doc, int mix) : base(doc, mix)
        {
            m_saq = new SAQRisikoprofil(doc.UWParameter, m_doc);
        }

        public override double UWGrundwert(Evdavik.Sim.Result zahlung)
        {
            int stateofyear = 0;
            // stateofyear is 0, so the divisor (1+rlz)^0 equals 1 and the result is what
            // SEquivalence returns for the mean with the SEAbschlag value.
            return m_saq.SEquivalence(zahlung.mw, m_saq.SEAbschlag( zahlung, stateofyear)) / Math.Pow(1 + UWParameter.rlz, stateofyear);
        }

    }

    public class UWRisikoprofilDiskontWACC : UWRisikoprofil_
    {
        double m_wacc0;

        public UWRisikoprofilDiskontWACC(UWDocument doc, int mix) : base(doc, mix) 
        {
            WACC w = WACC.CreateWACC(doc, mix, UWParameter, doc.Wachstum, Planungen.Length);
            // The WACC is evaluated once, for simulation year 0, at construction.
            m_wacc0 = w.wacc(new WACCParamPerSimYear(doc.SimResultAlternative(mix), m_ekb,0));
        }

        public override double UWGrundwert(Evdavik.Sim.Result zahlung)
        {
            double wacc;
            // Unless the method is DiskontFaktorManual, the rate is the year-0 WACC minus rlz, and
            // a negative mean uses 1 − rate. For example, WACC 0.09 with rlz 0.03 gives 0.06, so a
            // mean of 1000 becomes about 943.40 and a mean of −1000 about −1063.83.
            if (UWParameter.Risikoprofil.PESimBewertMethode != RisikoprofilMethode.BewertMethod.DiskontFaktorManual) wacc = m_wacc0 - UWParameter.rlz;
            else wacc = UWParameter.Risikoprofil.PESimDiskontFaktManual;

            double diskontfaktor;

            if( zahlung.mw < 0)diskontfaktor = 1-wacc;
            else diskontfaktor = 1+wacc;
            return zahlung.mw /diskontfaktor;
        }
    }

}
