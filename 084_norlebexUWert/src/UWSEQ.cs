/*
 * Certainty-equivalent variant of the DCF valuation. Each year's payment is the after-tax payment
 * minus its correction, reduced by a safety deduction that SAQWACC derives from that payment and
 * the expected revenue; years after a sale count as zero. Payments are discounted with the
 * debt-cost discount built from the plan years. TaxShield adds each year's discounted interest tax
 * shield and a terminal term. GetWorkflow declares the inputs and calculation units this method
 * needs, and Description adds its plain or symbolic formulas after the base description.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using teldarel.data;
// using teldarel.stat;
using Evdavik;
using Evdavik.Services;
using Evdavik.Properties;
using Evdavik.Algebra;
using Evdavik.Formatting;
using Evdavik.Aggr;
// using Evdavik.XValue;
using Evdavik.Documents;
using Evdavik.TimeSeries;
using Investigator;
using Evdavik.Sim;
using norlebex.UWert.Description;
using Evdavik.DropZone;

namespace norlebex.UWert 
{
    public class UWSEQ : UWDCF,IDescription
    {
        public readonly SAQWACC saq;

       

        public UWSEQ(UWDocument uwdoc, SimResultAlternative ms) : base(uwdoc, ms)
        {
            // Runs after the base constructor, which sets u and m_ekb, so both are available here.
            saq = new SAQWACC(this.u, m_ekb, uwdoc.doc);
            m_millname = "Unternehmenswert";
        }
        

        public override IEnumerable<UWLine> DetailLines()
        {
            List<UWLine> l = new List<UWLine>();
            var c = Central.Instance.Translator();
            l.Add(new UWLine(c["VC.UnternehmenswertPhase0"], Unternehmenswert0()));
            l.Add(new UWLine(c["VC.UnternehmenswertPhase1"], Unternehmenswert1()));
            // NanSymbol is the text shown when the phase-2 value is NaN.
            l.Add( new UWLine(c["VC.UnternehmenswertPhase2"], Unternehmenswert2()) { NanSymbol = "EKK oder FKK <= W2" });
            // The net-bank-liabilities row appears only when the result basis includes them.
            if (!Ergebnisbezug.Create(this.u,m_sra).OhneNBV)
                l.Add(new UWLine(string.Format("- {0}", CulturePositionLabel.GetLabel("Nettobankverbindlichkeiten")), nettobankverbindlichkeiten));

            // When the payment value is below the substance value at the valuation date, rows for
            // that payment value and for the equity endowment come first; the company-value result
            // row is shown in both branches.
            if (this.ZahlungswertUnterSubstanzwertZumStichtag())
            {
                l.Add(new UWLine(c["VC.WertDerZahlungenNachSicherheitsäquivalenz-Ansatz"], FundamentalerWertZahlungMitsteuer()) { style="result" });
                l.Add(new UWLine(c["VC.Eigenkapitalausstattung"], Unternehmenswert()));

                l.Add(new UWLine(c["VC.UnternehmenswertNachSicherheitsäquivalenz-Ansatz"], Unternehmenswert()) { style = "result" });
            } else
                l.Add(new UWLine(c["VC.UnternehmenswertNachSicherheitsäquivalenz-Ansatz"], Unternehmenswert()) { style = "result" });

            if (u.PersoenlicheSteuer.Enabled)
            {
                // The personal-tax row scales the same value by the company share.
                l.Add( new UWLine(c["VC.UnternehmenswertNachWACCPSlSteuer-Ansatz"], Unternehmenswert() * u.PersoenlicheSteuer.UnternehmensAnteil) { style = "result" }); 
            }
            return l;
        }
        public override string Label()
        {
            return "SEQ";            
        }


        public double SEAbschlag(int year)
        {            
            double z = this.Ergebnisbezug.ZahlungNachSteuer(year);

            // With no simulation result or no revenue result, the revenue becomes NaN and so does
            // the deduction.
            double umsatz = m_sra?.Result((string)Positionen.umsatz, year)?.mw ?? double.NaN;

            return this.saq.SEAbschlag(z, umsatz, year);
        }

       
        public double SEquivalence(int year)
        {
            // A year in which the company is already sold adds nothing.
            if (u.IsVerkauft(year))
                return 0.0;

            double zahlung = this.Ergebnisbezug.ZahlungNachSteuer(year);

            //umsatz ist immer Syn -> immer zuverlässig, nicht problema-spezifisch
            double umsatz = m_sra?.Result((string)Positionen.umsatz, year)?.mw ?? double.NaN;
            // The correction is subtracted from the payment, but the deduction is still computed
            // from the uncorrected payment and the revenue.
            return this.saq.SEquivalence(zahlung - this.Zahlungskorrektur(year), this.saq.SEAbschlag(zahlung, umsatz, year));
        }

        public override IDiskont Diskontsatz()
        {
            var fkk = u.FKK();
            var arrPlanungen = Planungen.ToArray();
            // The debt-cost discount is built from the plan years in their current order.
            return DiskontFKK.CreateDiskont(fkk, arrPlanungen);
        }
        public override double Zahlung(int year)
        {

            return SEquivalence(year);
        }

        public override double TaxShield()
        {
            // When the result basis excludes net bank liabilities, there is no tax shield. The
            // basis is created here with no simulation result.
            if ((Ergebnisbezug.Create(u,null)).OhneNBV)
                return 0;

            IDiskont D = DiskontEKK.CreateDiskont(u.EKK(), m_sra, u.rlz);
            var fkk = u.FKK();
            var arrPlanungen = Planungen.ToArray();
            IDiskont S = DiskontFKK.CreateDiskont(fkk, arrPlanungen);
            //nominelle Diskontsatz 
            double ts = 0.0;
            // For each year before TVPeriod, the term is tax rate × steuersatz0b × the debt factor
            // from 0 to that year × the expected bank liabilities, discounted by the equity
            // discount stepped to that year. The loop returns early in the sale year, so no
            // terminal term is added.
            for (int year = 0; year < TVPeriod; year++)
            {
                D.StepTo(year);
                double diskZeile = D.Diskont(this.u.Steuersatz * this.u.steuersatz0b * S.EinzelDiskontFaktor(0, year) * (m_sra?.Result((string)Positionen.verbindlichkeitenBanken, year)?.mw ?? double.NaN));
                ts += diskZeile;

                if (this.Verkaufsjahr(year))
                    return ts;
            }
           
            double df = D.EinzelDiskontFaktor(0.0, TVPeriod); 
            // The terminal term needs both discount factors at TVPeriod to exceed the revenue
            // growth rate in phase 2; otherwise the result is NaN. Example: a factor of 1.07 with
            // growth 0.02 passes.
            if(df - w.WachstumsrateUmsatz2 <= 0.0)
                return Double.NaN;

            double dfP = S.EinzelDiskontFaktor(0.0, TVPeriod);
            if (dfP - w.WachstumsrateUmsatz2 <= 0.0)
                return Double.NaN;
            D.StepTo(TVPeriod - 1);
            // Uses the liabilities of TVPeriod and divides by the equity factor at TVPeriod − 1
            // and by the terminal rate derived from df.
            double tsTV = u.Steuersatz * u.steuersatz0b * dfP  * (m_sra?.Result((string)Positionen.verbindlichkeitenBanken, TVPeriod)?.mw ?? double.NaN) / D.CurrentDiskontFaktor(0.0)  / DiskontzinsTV(df);
            // With a fictitious sale, the terminal shield keeps only the share left after sale
            // tax.
            if (u.HasVerkaufFiktiv())
                tsTV *= (1 - this.u.PersoenlicheSteuer.VerkaufsSteuer);

            return ts + tsTV;
        }


        public override void GetWorkflow(Workflow w,Supplys supply)
        {
            w.AddInput(new Investigator.Requirement("EKK"));
            w.AddInput(new Investigator.Requirement("FKK"));
            w.AddInput(UWDescription.zahlung);
            w.AddOutput(new Investigator.Requirement("Unternehmenswert",typeof(double),ExpectedSource.System));
            w.AddInput( UWDescription.SAF1 );
            w.AddInput( UWDescription.SAF2);
            w.AddInput( UWDescription.SAF3);
            w.AddInput( UWDescription.Sicherheitsabschlag);
            w.AddInput(new Investigator.Requirement("DivRisikomenge", typeof(double)) { Group = "SAQ" });
            w.AddInput(new Investigator.Requirement("RisikopreisSAQ", typeof(double)) { Group = "SAQ" });

            w.AddMill(new MarktRisiko(u, m_doc));
            w.AddMill( Ergebnisbezug);
            w.AddMill(new FKKRoot());
            w.AddMill(new EKKRoot());
            w.AddMill(new DivRisikomenge(u, m_doc));
            w.AddInput(UWDescription.steuersatz);
            w.AddInput(UWDescription.steuersatz0b);
            w.AddInput(UWDescription.rlz);
        }


        public override void Description(DescriptionType type, List<string> content)
        {
            

            base.Description(type, content);
            // After the base text, NoFormula stops here; otherwise only the plain and symbolic
            // formats add anything.
            if (type.HasFlag(DescriptionType.NoFormula))
                return;
            switch(type & DescriptionType.Format)
            {
                case DescriptionType.plain:
                    content.Add("SAQ");
                    break;
                case DescriptionType.symbolic:
                    {
                        string zahlung = UWDescription.zahlung.Formula(DescriptionType.symbolic,new NamedMathParameters(),new ExternalSupply(u));
                        var plan = ((IReadonlyDoc)m_doc).PlanJahresabschluesse();
                        var fkk = u.FKK();
                        var arrPlanungen = plan.ItemArray.ToArray();
                        var DF = DiskontFKK.Formula( new ExternalSupply( u ), (IMath)DiskontFKK.CreateDiskont( fkk, arrPlanungen ), type, u.FKK(), UWDescription.rlz, UWDescription.zahlung );
                        var taxshield = new DescriptionItem("taxshield", typeof(double),"TS".Index("t")
                            , string.Format("{0}<symbol>sdot</symbol>{1}<symbol>sdot</symbol>{2}<symbol>sdot</symbol>E({3})",
                            UWDescription.steuersatz.Description(DescriptionType.symbolic), UWDescription.steuersatz0b.Description(DescriptionType.symbolic), "k".Index("FK, t"), CulturePositionLabel.GetLabel("verbindlichkeitenBanken")));
                        var dtaxshield = new DescriptionItem("dtaxshield", typeof(double),"D".Index("TS, t"), DiskontEKK.Formula( (IMath)DiskontEKK.CreateDiskont(u.EKK(), m_sra, u.rlz), type, u.EKK(), UWDescription.rlz, taxshield
                           , new ExternalSupply( u ) ));
                        var dz = new DescriptionItem("dz", typeof(double), "D".Index("Z, t"), DF);
                        // The value formula sums, over the plan years, the discounted certainty
                        // equivalent and the discounted tax shield.
                        content.Add(string.Format("W({0})=<sum><indexfrom>t=1</indexfrom><indexto>Planjahre</indexto><vector><div><span>SEQ({0})</span><span>{1}</span></div>+<div><span>{3}</span><span>{2}</span></div></vector></sum>",
                           zahlung,DF,dtaxshield.Formula(DescriptionType.symbolic,new NamedMathParameters(),new ExternalSupply(u)),taxshield.Formula(DescriptionType.symbolic,new NamedMathParameters(),new ExternalSupply(u))));
                        // The deduction formula is built from placeholders 0–7: market risk, the
                        // three factors SAF1 to SAF3, the base deduction, the diversified risk
                        // quantity, the payment and the revenue label.
                        content.Add(string.Format("SA({6}) = {4} + {1}<symbol>sdot</symbol>E({6}) + {2}<symbol>sdot</symbol>E({7}) + {3}<symbol>sdot</symbol>{5}<symbol>sdot</symbol>{0}",
                            (new MarktRisiko(u,m_doc)).Formula(type,new NamedMathParameters(),new ExternalSupply(u)), UWDescription.SAF1.Description(type), UWDescription.SAF2.Description(type),
                            UWDescription.SAF3.Description(type), UWDescription.Sicherheitsabschlag.Description(type),((IMath)new DivRisikomenge(u,m_doc)).Formula(type,new NamedMathParameters(),new ExternalSupply(u)),zahlung, CulturePositionLabel.GetLabel("umsatz")));
                        content.Add(string.Format("SEQ({0}) = E({0}) - SA({0})",zahlung));
                        content.Add(taxshield.Formula(DescriptionType.assign,new NamedMathParameters(),new ExternalSupply(u)));
                        content.Add(dtaxshield.Formula(DescriptionType.assign, new NamedMathParameters(), new ExternalSupply(u)));
                        content.Add(dz.Formula(DescriptionType.assign, new NamedMathParameters(), new ExternalSupply(u)));
                
                    }
                    break;

            }
        }
    }
  
}
