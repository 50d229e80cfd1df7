/*
 * Assembles the SAQ valuation report and defines its panels. The report constructor creates one
 * FormulasSAQ object and hands it, with the document, to every panel. Each panel sets a context
 * key and fills itself in its constructor, so all values are computed when the report is built.
 * Panel 1 lists key results and the parameter panel lists inputs and a derived target rating.
 * Panel 4 pairs formula texts with computed values. Panel 5 lays out per-year vectors that
 * discount certainty equivalents and, when net bank liabilities apply, a tax shield, with
 * subtotals per planning phase.
 */
using System;
using System.Collections.Generic;
using System.Linq;
// using Evdavik.Communication;
using Evdavik.Aggr;
using Evdavik.Render;
// using Evdavik_Communication;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Documents;
using Evdavik.DropZone;
// using Evdavik.Scripting;
using Evdavik.Infrastructure.Attributes;
using Evdavik.TimeSeries;

using SimOptions = Evdavik.Aggr.SimOptions;
namespace norlebex.UWert.Reports
{
    [Report("BewertungsreportSAQ", "Bewertungsreport SAQ")]
    public class BewertungsReportSAQ : BewertungsReport
    {
        /// <summary>
        /// Panels listed together form one LineRenderInfo. The list is cleared between lines so
        /// each line holds only its own pair. Panels 4 and 5 are added without an inner frame.
        /// </summary>
        public BewertungsReportSAQ(IDocument doc, int mix) : base(doc, mix)
        {
            FormulasSAQ f = new FormulasSAQ(uw, mix);
            List<RenderInfo> list = new List<RenderInfo>();
            list.Add(new RenderOutcomeParameter(new OutcomeReport1SAQ(uw, f)));
            list.Add(new RenderOutcomeParameter(new OutcomeReport1b(uw, f)));
            Add(new LineRenderInfo(list.ToArray()));
            list.Clear();
            list.Add(new RenderOutcomeParameter(new OutcomeReportMarktparameter(uw, f)));
            list.Add(new RenderOutcomeParameter(new OutcomeReportBewertungsparameterSAQ(uw, f)));
            Add(new LineRenderInfo(list.ToArray()));
            list.Clear();
            list.Add(new RenderOutcomeParameter(new OutcomeReportPlanungsstruktur(uw, f)));
            list.Add(CreateChart());
            Add(new LineRenderInfo(list.ToArray()));
            Add(new RenderOutcomeParameter(new OutcomeReportSAQ4(uw, f)) { InnerFrame = false });
            Add(new RenderOutcomeParameter(new OutcomeReportSAQ5(uw, f)) { InnerFrame = false });
            Add(new RenderOutcomeParameter(new OutcomeReportPlausibilitaet(uw, f)));
        }
    }

    /// <summary>
    /// Ergebnisreport Nr.1
    /// </summary>
    public class OutcomeReport1SAQ : OutcomeReportDefinition
    {
        public OutcomeReport1SAQ(UWDocument doc, FormulasSAQ f)
        {
            // The context is set before Fill so it is already in place for every Add call.
            context = "SAQ1";
            Fill(doc, f);
        }

        public void Fill(UWDocument doc, FormulasSAQ f)
        {
            Add(new HeaderLine("Wichtige Ergebnisse auf einen Blick"));
            Add("stichtag", doc.UWParameter.stichtag);
            Add("FunSzB", ((UWDCF)f.um).FundamentalerWertStichtag());
            // The risk price is taken at the model's terminal-value period, with f.rm.MitNiveau()
            // and the Niveau passed as extra row arguments.
            Add("RisikopreisSAQ", ((SAQ)f.um.saq).marktRisiko.Risikopreis(((UWDCF)f.um).TVPeriod), f.rm.MitNiveau(), doc.UWParameter.Niveau);
            Add("Mehrjahresrisikomenge", f.Risikomenge.MehrjahresRisikomenge(f.tvperiod));
            Add("KumAusfallBisTV", f.PDkum, f.PDkumlabel);
            Add("DJAusfallBisTV", f.AverageDefault());
            // The average default probability up to the terminal value is classified on the scale
            // named in the risk options. If Classify returns null, the ?. operator passes a null
            // rating to Add.
            var scale = teldarel.MJPlanung.FinanzratingFunction.rconstants.Scale(SimOptions.RisikoOptions().scalename);
            Add("angemessenesRating", scale.Classify( f.AverageDefault())?.rating);
        }
    }

    /// <summary>
    /// Bewertungsparameter SAQ
    /// </summary>
    public class OutcomeReportBewertungsparameterSAQ : OutcomeReportDefinition
    {
        public OutcomeReportBewertungsparameterSAQ(UWDocument doc, Formulas f)
        {
            context = "SAQ2b";
            Fill(doc, f);
        }

        public void Fill(UWDocument doc, Formulas f)
        {
            Add(new HeaderLine("Bewertungsparameter"));

            Add(new HeaderLine2("Bewertungsobjekt"));

            Add("Ergebnisposition", CulturePositionLabel.GetLabel(doc.UWParameter.ergebnisbezug));
            Add("Risikoposition", CulturePositionLabel.GetLabel(doc.UWParameter.risikobezug));
            Add("langfristigerUnternehmenssteuersatz", doc.UWParameter.Steuersatz2);
            Add("steuersatz0", doc.UWParameter.steuersatz0);
            Add("steuersatz0b", doc.UWParameter.steuersatz0b);
            Add(new HeaderLine2("Bewertungssubjekt"));
            Add("RisikomassBezugNiveau", doc.UWParameter.Risikomass, doc.UWParameter.ergebnisbezug, doc.UWParameter.Niveau);
            var scale = teldarel.MJPlanung.FinanzratingFunction.rconstants.Scale(SimOptions.RisikoOptions().scalename);
            // The target rating classifies 1 - Niveau on the same scale: a Niveau of 0.99 is
            // looked up as 0.01.
            Add("Zielrating", scale.Classify(1- doc.UWParameter.Niveau)?.rating);
            Add("ESicherheitsabschlag", doc.UWParameter.Sicherheitsabschlag);
            Add("SAF1", doc.UWParameter.SAF1);
            Add("SAF2", doc.UWParameter.SAF2);
            Add("SAF3", doc.UWParameter.SAF3);
        }
    }

    /// <summary>
    /// Outcome-Report-N °4 für SAQ
    /// </summary>
    public class OutcomeReportSAQ4 : OutcomeReportDefinition
    {
        public OutcomeReportSAQ4(UWDocument doc, FormulasSAQ f)
        {
            context = "SAQ4";
            Fill(doc, f);
        }

        public void Fill(UWDocument doc, FormulasSAQ f)
        {
            // Each AddDescription pairs a formula written in the report's markup with a computed
            // value. The markup is display text only and never feeds the calculation.
            AddDescription("RisikopreisSAQ", OD.OutcomeSymbol("RisikopreisSAQ") + "=<div><span>(1+" + OD.OutcomeSymbol("RenditeMarktportfolio") + Sequences.Exponent(")", "TV") + Sequences.Exponent("-(1+" + OD.OutcomeSymbol("Fremdkapitalkosten") + ")", "TV") + "</span><span>" + OD.OutcomeSymbol("MarktportfolioeinesJahres") + "<symbol>sdot</symbol>" + "<root>TV</root></span></div>", f.Risikopreis(), f.rm.MitNiveau(), doc.UWParameter.Niveau);
            AddDescription("PDTV", string.Empty, f.ptv, f.ptvlabel);
            // The formula is filled with DiskontsatzTV(0), w2 and ptv as percentages with one
            // decimal; {1} appears twice because the w term recurs. Example: 5%, 1% and 2% render
            // as 5.0%-1.0%+2.0%*(1+1.0%).
            AddDescription("DiskontierungszinsTV", string.Format(OD.OutcomeSymbol("DiskontierungszinsTV") + "=<offset><base>k</base><sub>FK, TV</sub></offset>-<offset><base>w</base><sub>TV</sub></offset>+<offset><base>p</base><sub>TV</sub></offset><symbol>bull</symbol>(1+<offset><base>w</base><sub>TV</sub></offset>)={0:0.0%}-{1:0.0%}+{2:0.0%}*(1+{1:0.0%})", ((UWDCF)f.um).DiskontsatzTV(0d), f.w2, f.ptv),
                f.Diskontierungszins());

            // Ergebnisbezug switches parts of the panel on and off. Tax-shield rows are added only
            // when OhneNBV is false, and the after-tax factors depend on OhneSteuer.
            var b = Ergebnisbezug.Create(doc.UWParameter);
            if (!b.OhneNBV)
            {
                // The tax-shield rate uses a separate discount built from EKK(), m_sra and rlz.
                // The UW_FK casts need the model to be of that type whenever net bank liabilities
                // are included.
                IDiskont d = DiskontEKK.CreateDiskont((f.um as UW_FK).u.EKK(),(f.um as UW_FK).m_sra, (f.um as UW_FK).u.rlz);
                AddDescription("DiskontierungszinsTVTaxShield", string.Format(OD.OutcomeSymbol("DiskontierungszinsTVTaxShield") + "=<offset><base>k</base><sub>EK, TV</sub></offset>-<offset><base>w</base><sub>TV</sub></offset>+<offset><base>p</base><sub>TV</sub></offset><symbol>bull</symbol>(1+<offset><base>w</base><sub>TV</sub></offset>)={0:0.0%}-{1:0.0%}+{2:0.0%}*(1+{1:0.0%})", d.EinzelDiskontFaktor(0, f.tvperiod), f.w2, f.ptv),
                    ((UWDCF)f.um).DiskontzinsTV(d.EinzelDiskontFaktor(0, f.tvperiod)));
            }

            AddDescription("TerminalValueMultiple", string.Format("<offset><base>m</base><sub>TV</sub></offset>=<div><span>1</span><offset><base>i</base><sub>TV</sub></offset></div>=<div style=\"vertical-align:middle\"><span>1</span><span>{0:0.0%}</span></div>", f.Diskontierungszins()), (f.Modell as UWDCF).TerminalValueMultiple());

            List<string> terms = new List<string>();
            terms.Add("<offset><base>E</base><sub>t</sub></offset>");
            // mw is the product of the tax factors applied. Example: Steuersatz2 0.3 and
            // steuersatz0 0.5 give 1 - 0.15 = 0.85. An enabled personal tax of 0.25 then gives
            // 0.85 * 0.75 = 0.6375, shown as 63.8%.
            double mw = 1d;
            if (!b.OhneSteuer)
            {
                terms.Add("(1-s*s0)");
                mw *= 1d-doc.UWParameter.Steuersatz2 * doc.UWParameter.steuersatz0;
            }
            if (UnternehmenswertParameter.UsePslSteuer && doc.UWParameter.PersoenlicheSteuer.Enabled)
            {
                terms.Add("(1-<offset><base>s</base><sub>P</sub></offset>)");
                mw *= 1d - doc.UWParameter.PersoenlicheSteuer.PslSteuer;
            }
            // The numeric form is appended only when at least one tax factor joined E_t. Otherwise
            // the line shows E_t alone.
            string form2 = terms.Count>1?" = " + terms[0] + " * " + $"{mw:0.0%}":string.Empty;
            AddDescription("ZahlungNachSteuer", OD.OutcomeSymbol("ZahlungNachSteuer") + " = " + string.Join("*", terms.ToArray()) + form2, string.Empty);

            AddDescription("Sicherheitsabschlag", OD.OutcomeSymbol("Sicherheitsabschlag") + "=" + OD.OutcomeSymbol("RisikopreisSAQ") + "<symbol>sdot</symbol>" + Sequences.Index("R(<tilde>Z</tilde>", "TV")+")", f.um.SEAbschlag(f.tvperiod));
            AddDescription("Sicherheitsäquivalent", OD.OutcomeSymbol("Sicherheitsäquivalent") + "=" + OD.OutcomeSymbol("ESicherheitsabschlag") + "+" + OD.OutcomeSymbol("SAF1") + Sequences.Index("<symbol>sdot</symbol>E(<tilde>Z</tilde>", "TV") + ")+" + OD.OutcomeSymbol("SAF2") + Sequences.Index("<symbol>sdot</symbol>E(Umsatz", "TV") + ")+" + OD.OutcomeSymbol("SAF3") + "<symbol>sdot</symbol>R(Z)", f.um.SEquivalence(f.tvperiod));

            // The displayed formula sums the discounted payments net of SA up to TV-1 and adds the
            // terminal term over i_TV. The value comes from GesamtunternehmenswertOhneSteuer.
            AddDescription("Unternehmenswert", OD.OutcomeSymbol("Unternehmenswert") + " = <sum style=\"vertical-align:middle\"><indexfrom>t=1</indexfrom><indexto>TV-1</indexto><vector><div><span><offset><base><tilde>Z</tilde></base><super>e</super><sub>t</sub></offset>-" + Sequences.Index("SA", "t") + "</span><offset><base><bracket>1+" + OD.OutcomeSymbol("Fremdkapitalkosten") + "</bracket></base><super>t</super></offset></div></vector></sum><span style=\"align:MiddleCenter\">+</span><div style=\"align:MiddleCenter\"><span>1</span><offset><base><bracket>1+" + OD.OutcomeSymbol("Fremdkapitalkosten") + "</bracket>" + Sequences.Mal("</base><super>TV-1</super></offset></div>") + "<div style=\"vertical-align:middle\"><span><offset><base><tilde>Z</tilde></base><super>e</super><sub>TV</sub></offset>-" + Sequences.Index("SA", "TV") + "</span><offset><base>i</base><sub>TV</sub></offset></div>", (f.um as UWDCF).GesamtunternehmenswertOhneSteuer());
            if (!b.OhneNBV)
            {
                AddDescription("Nettobankverbindlichkeiten", string.Empty, doc.ist_nettobankverbindlichkeiten);
                AddDescription("Pensionsrueckstellungen", string.Empty, doc.ist_pensionsrueckstellungen);
            }
            // The displayed terms follow the same switches as the rows. Net bank liabilities are
            // subtracted unless OhneNBV is set. Pension provisions are subtracted only when NBV is
            // included and usepensionskosten is set.
            AddDescription("FundamentalerWertderZahlungohneSteuer", string.Format(OD.OutcomeSymbol("FundamentalerWertderZahlungohneSteuer") + " = " + OD.OutcomeSymbol("Unternehmenswert") + "{0}{1}", (b.OhneNBV? string.Empty : " - " + OD.OutcomeSymbol("Nettobankverbindlichkeiten")),(!b.OhneNBV && doc.UWParameter.usepensionskosten?" - " + OD.OutcomeSymbol("Pensionsrueckstellungen"):string.Empty)), (f.um as UWDCF).Zahlungswert());
            // There are no braces, so only the TaxShield description depends on this condition.
            if (!b.OhneNBV)
            AddDescription("TaxShield", string.Format("<sum style=\"vertical-align:middle\"><indexfrom>t=1</indexfrom><indexto>TV-1</indexto><vector><div><span>" + Sequences.Mal(OD.OutcomeSymbol("langfristigerUnternehmenssteuersatz")) + Sequences.Mal(OD.OutcomeSymbol("Steuersatz0b")) + Sequences.Mal(OD.OutcomeSymbol("Fremdkapitalkosten")) + Sequences.Index("Verb.Banken", "t") + "</span><offset><base>(1+" + OD.OutcomeSymbol("Eigenkapitalkosten") + ")</base><super>t</super></offset></div></vector></sum>+<div><span>1</span><offset><base>(1+" + OD.OutcomeSymbol("Eigenkapitalkosten") + Sequences.Mal(")</base><super>TV-1</super></offset></div>") + "<div><span>" + Sequences.Mal(OD.OutcomeSymbol("langfristigerUnternehmenssteuersatz")) + Sequences.Mal(OD.OutcomeSymbol("Steuersatz0b")) + Sequences.Mal(OD.OutcomeSymbol("Fremdkapitalkosten")) + Sequences.Index("Verb.Banken", "TV") + "</span>" + OD.OutcomeSymbol("DiskontierungszinsTVTaxShield") + "</div>"), (f.um as UWDCF).TaxShield());
            AddDescription("FundamentalerWertderZahlungmitSteuer", string.Empty, f.uf.FundamentalerWertZahlungMitsteuer());
            AddDescription("eigenkapital", string.Empty, doc.ist_eigenkapital);
            AddDescription("FundamentalerWertmitSteuer", string.Empty, ((UnternehmenswertMethode)f.um).Unternehmenswert());
            AddDescription("FundamentalerUnternehmenswertBewertungsstichtag", string.Empty, f.uf.FundamentalerWertStichtag());
        }
    }

    /// <summary>
    /// Outcome-Report N °5 für SAQ
    /// </summary>
    public class OutcomeReportSAQ5 : OutcomeReport5
    {
        /// <summary>
        /// The context is replaced after the base constructor has run, and then the SAQ-specific
        /// rows are filled.
        /// </summary>
        public OutcomeReportSAQ5(UWDocument doc, FormulasSAQ f) : base(doc, f)
        {
            context = "SAQ5";
            Fill(doc, f);
        }

        public void Fill(UWDocument doc, FormulasSAQ f)
        {
            // Without simulation results this method adds no rows at all.
            if (doc.Sim != null)
            {
                FillHeader();
                FillWkt();

                Risikomengen rm = f.Risikomenge;

                // Every vector has years + 1 slots: one per year plus a final slot. Here the final
                // slot stays null and gives an empty cell, while the Unternehmenswert and
                // TaxShield rows put their totals there.
                object[] rm2 = new object[years + 1];
                for (int ii = 0; ii < years; ii++)
                    rm2[ii] = rm.EinjahresRisikomenge(ii);
                Add(new OutcomeVector("Einjahresrisikomenge", rm2));
                rm2 = new object[years + 1];
                for (int ii = 0; ii < years; ii++)
                    rm2[ii] = rm.MehrjahresRisikomenge(ii);
                Add(new OutcomeVector("Mehrjahresrisikomenge", rm2));
                rm2 = new object[years + 1];
                MarktRisiko mr = ((SAQ)f.um.saq).marktRisiko;
                for (int ii = 0; ii < years; ii++)
                    rm2[ii] = mr.Risikopreis(ii);
                Add(new OutcomeVector("RisikopreisSAQ", rm2, f.rm.MitNiveau(), doc.UWParameter.Niveau));

                // An empty id with all-null strings produces a blank separator row.
                Add(new OutcomeVector("", new string[years + 1]));

                var rm3 = Risikomass.CreateRisikomass(doc.UWParameter.Risikomass);

                rm2 = new object[years + 1];
                for (int ii = 0; ii < years; ii++)
                {
                    // Results are indexed by result reference, year and mix. A missing result
                    // leaves that year's slot null.
                    Evdavik.Sim.Result sim_res = doc.Sim.Result[doc.UWParameter.ergebnisbezug, ii, f.mix];
                    if (sim_res != null)
                        rm2[ii] = rm3.Risikomenge(sim_res,doc.UWParameter.Niveau);
                }
                Add(new OutcomeVector("Risikomenge", rm2,doc.UWParameter.Risikomass, doc.UWParameter.ergebnisbezug, doc.UWParameter.Niveau));

                FillUW(f);
            }
        }

        public void FillUW(FormulasSAQ f)
        {
            // Builds the valuation rows in order: payments before and after tax, then the safety
            // deduction and certainty equivalents. Discount factors, discounted values and phase
            // subtotals follow. When net bank liabilities apply, the same chain is repeated for
            // the tax shield.
            object[] outcome = new object[years + 1];

            var er = (f.Modell as UWDCF).Ergebnisbezug;
            for (int ii = 0; ii < years; ii++)
                outcome[ii] = er.Zahlung(ii);
            Add(new OutcomeVector("MittelwertErgebnisbezug", outcome, doc.UWParameter.ergebnisbezug));

            outcome = new object[years + 1];
            for (int ii = 0; ii < years; ii++)
                outcome[ii] =er.ZahlungNachSteuer(ii);
            Add(new OutcomeVector("MittelwertZahlung", outcome, doc.UWParameter.ergebnisbezug));
            outcome = new object[years + 1];
            for (int ii = 0; ii < years; ii++)
                outcome[ii] = f.um.SEAbschlag(ii);
            Add(new OutcomeVector("Sicherheitsabschlag", outcome));
            // At this point outcome holds the certainty equivalents. They are discounted below and
            // only added after the loop, just before the discount-factor row.
            outcome = new object[years + 1];
            for (int ii = 0; ii < years; ii++)
                outcome[ii] = f.um.SEquivalence(ii);
            IDiskont d = ((UWDCF)f.um).Diskontsatz();
            object[] diskontfaktor = new object[years + 1];
            object[] dpw = new object[years + 1];
            object[] uv = new object[years + 1];
            double cur_unv = 0d;
            double uvsum = 0d;

            for (int ii = 0; ii < years; ii++)
            {
                // StepTo must run before CurrentDiskontFaktor so the factor belongs to year ii.
                // The year's certainty equivalent is passed in.
                d.StepTo(ii);
                diskontfaktor[ii] = d.CurrentDiskontFaktor((double)outcome[ii]);
                // In the final year the previous factor is divided by the terminal value multiple,
                // so dpw becomes the payment times the multiple over the previous factor. Example:
                // factor 1.2 and multiple 12.5 give 0.096, so a payment of 100 becomes about
                // 1041.7. This step reads the previous year's factor, so it needs an earlier year.
                if (ii == years - 1)
                {
                    diskontfaktor[ii] = (double)diskontfaktor[ii - 1] / (f.Modell as UWDCF).TerminalValueMultiple();
                }
                dpw[ii] = (double)outcome[ii] / (double)diskontfaktor[ii];
                cur_unv += (double)dpw[ii];
                // Running sums are written out at three points: the last detailed planning year,
                // the end of growth phase 1 and the TV year. Example: 3 plans, a phase 1 of 2 and
                // 6 years give subtotals at 2, 4 and 5, with their sum in uv[6]. Other slots stay
                // null.
                if (ii == doc.Planungen.Length - 1 ||
                    ii == doc.Planungen.Length + doc.Wachstum.LaengePhase1 - 1 ||
                    ii == years - 1)
                {
                    uv[ii] = cur_unv;
                    uvsum += cur_unv;
                    cur_unv = 0d;
                }
            }
            uv[years] = uvsum;
            Add(new OutcomeVector("Sicherheitsäquivalent", outcome));
            Add(new OutcomeVector("Diskontierungsfaktor", diskontfaktor));
            Add(new OutcomeVector("diskontierterPeriodenwert", dpw));
            Add(new OutcomeVector("Unternehmenswert", uv));
            if (!Ergebnisbezug.Create(doc.UWParameter).OhneNBV)
            {
                //Steuerwert
                IDiskont diskont = DiskontEKK.CreateDiskont((f.um as UW_FK).u.EKK(), (f.um as UW_FK).m_sra, (f.um as UW_FK).u.rlz);
                object[] steuerwert = new object[years + 1];

                for (int ii = 0; ii < years; ii++)
                {
                    // Years before LaengePhase1 - 1 use Steuersatz1, later years Steuersatz2; with
                    // LaengePhase1 = 3, years 0 and 1 use Steuersatz1. The base is rate times
                    // steuersatz0b times d's single factor from 0 to ii times the year's mean bank
                    // liabilities.
                    double curSteuersatz = ii < ((UWDCF)f.um).w.LaengePhase1 - 1 ? ((UW_FK)f.um).u.Steuersatz1 : ((UW_FK)f.um).u.Steuersatz2;
                    steuerwert[ii] = curSteuersatz * ((UW_FK)f.um).u.steuersatz0b * d.EinzelDiskontFaktor(0, ii) * ((Evdavik.DropZone.Summary)((UW_FK)f.um).m_sra.Result("verbindlichkeitenBanken", ii)).mw;
                }

                object[] diskontfaktor2 = new object[years + 1];
                dpw = new object[years + 1];
                object[] tszeitreihe = new object[years + 1];
                cur_unv = 0d;
                uvsum = 0d;

                for (int ii = 0; ii < years; ii++)
                {
                    // As above, StepTo comes before reading the factor so the factor belongs to
                    // year ii.
                    diskont.StepTo(ii);
                    diskontfaktor2[ii] = diskont.CurrentDiskontFaktor((double)steuerwert[ii]);
                    if (ii == years - 1)
                    {
                        // Here the terminal factor multiplies the previous factor by DiskontzinsTV
                        // of the single factor up to tvperiod, instead of dividing by a multiple.
                        diskontfaktor2[ii] = (double)diskontfaktor2[ii - 1] * (f.Modell as UWDCF).DiskontzinsTV(diskont.EinzelDiskontFaktor(0, tvperiod));
                    }
                    dpw[ii] = (double)steuerwert[ii] / (double)diskontfaktor2[ii];
                    cur_unv += (double)dpw[ii];
                    // The same phase ends are used, so the TaxShield subtotals line up with the
                    // Unternehmenswert subtotals.
                    if (ii == doc.Planungen.Length - 1 ||
                        ii == doc.Planungen.Length + doc.Wachstum.LaengePhase1 - 1 ||
                        ii == years - 1)
                    {
                        tszeitreihe[ii] = cur_unv;
                        uvsum += cur_unv;
                        cur_unv = 0d;
                    }
                }
                tszeitreihe[years] = uvsum;

                Add(new OutcomeVector("TaxShieldBase", steuerwert));
                Add(new OutcomeVector("Diskontierungsfaktor", diskontfaktor2));
                Add(new OutcomeVector("diskontierterPeriodenwert", dpw));
                Add(new OutcomeVector("TaxShield", tszeitreihe));
            }
        }
    }
}
