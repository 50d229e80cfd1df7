/*
 * Builds the formula report for the Variationskoeffizient valuation, where each AddDescription
 * call adds one entry made of a label, a formula in markup with values filled into its
 * placeholders, and a computed value taken from f or its members. Fill adds the entries in a fixed
 * sequence: the coefficient line, risk price, discount rate, terminal-value figures, the after-tax
 * payment factor, the value entries and two closing entries from f.uf. The coefficient line comes
 * in two forms, chosen by whether f.RisikomengeSplitted() is NaN. Which value entries appear
 * depends on the OhneNBV and OhneTS flags of an Ergebnisbezug built from doc.UWParameter.
 */
using Evdavik.Algebra;
// using Evdavik.Summary;
// using Evdavik.Time;
using System;
using System.Collections.Generic;
using System.Linq;

namespace norlebex.UWert.Reports
{
    public class OutcomeReport4 : OutcomeReportDefinition
    {
        /// <summary>
        /// context is assigned before Fill runs, and Fill adds its entries without needing any
        /// further call, so constructing the object is enough to populate the report.
        /// </summary>
        public OutcomeReport4(UWDocument doc, FormulasVariationskoeffizient f)
        {
            context = "Variationskoeffizient4";
            this.Fill(doc,f);
        }
        public void Fill(UWDocument doc, FormulasVariationskoeffizient f)
        {
            // The risk measure's description is built once and reused as a placeholder in several
            // formulas; "0.#%" scales Niveau by 100, so 0.995 prints as "99.5%" and 0.9 as "90%".
            var rm = Risikomass.CreateRisikomass(doc.UWParameter.Risikomass);
            var description = rm.Description(Investigator.DescriptionType.Latex, string.Empty, doc.UWParameter.Niveau.ToString("0.#%"));
            var currency = doc.Currency;

            // Both period numbers are used as year offsets from the first Planung's end date,
            // printed with "yyyy"; an offset of 3 prints the year three years after that end date.
            // They also select the periods passed to MeanResult.
            int tvperiod = doc.UWParameter.RealRepresentativePeriod(f.tvperiod);
            int rp = doc.UWParameter.FirstRiskPeriod;
            
            // In this form the coefficient is scaled by a growth factor, mean "umsatz" at tvperiod
            // divided by mean "umsatz" at rp, printed with "0.0000", so means of 110 and 100 give
            // "1.1000". When f.Result is NaN, placeholders {0} and {1} are left empty so that no
            // NaN amount is printed.
            if ((double.IsNaN(f.RisikomengeSplitted()) == true))
            {
                var line = "Variationskoeffizient";
                var eq3 = "<offset><base>V</base><sub>i</sub></offset>=<div style=\"vertical-align:middle\"><offset><base><tilde>R</tilde></base><sub><offset><base><tilde>Z</tilde></base><sub>1</sub></offset></sub><super>p</super></offset><offset><base><tilde>Z</tilde></base><super>e</super><sub>i</sub></offset></div>*Umsatzwachstum=<div style=\"vertical-align:middle\"><span>{2}(<offset><base><tilde>Z</tilde></base><sub>{4}</sub></offset>)</span><offset><base><tilde>Z</tilde></base><super>e</super><sub>{3}</sub></offset></div>=<div style=\"vertical-align:middle\"><span>{0}</span><span>{1}</span></div>*{5}";
                var eq = eq3;
                this.AddDescription(line,
                    string.Format(eq,
                    (Double.IsNaN(f.Result)) ? string.Empty : currency.Format(f.rm.Risikomenge(f.ergebnis0, f.niveau)),
                    (Double.IsNaN(f.Result)) ? string.Empty : currency.Format(f.Result), description, doc.Planungen[0].enddate.AddYears(tvperiod).ToString("yyyy"), doc.Planungen[0].enddate.AddYears(rp).ToString("yyyy"), (f.MeanResult("umsatz",tvperiod) / f.MeanResult("umsatz",rp)).ToString("0.0000")),
                    f.um.Variationskoeffzient());
            }
            else
            {
                // In this form no growth factor is applied, and the same year, derived from
                // f.tvperiod as in tvperiod above, fills both subscripts. RisikomengeSplitted and
                // conditionalergebnis supply the numerator and denominator.
                var line2 = "Variationskoeffizient";
                var eq4 = "<offset><base>V</base><sub>i</sub></offset>=<div style=\"vertical-align:middle\"><offset><base><tilde>R</tilde></base><sub><offset><base><tilde>Z</tilde></base><sub>i</sub></offset></sub><super>p</super></offset><offset><base><tilde>Z</tilde></base><super>e</super><sub>i</sub></offset></div>=<div style=\"vertical-align:middle\"><span>{2}(<offset><base><tilde>Z</tilde></base><sub>{3}</sub></offset>)</span><offset><base><tilde>Z</tilde></base><super>e</super><sub>{3}</sub></offset></div>=<div style=\"vertical-align:middle\"><span>{0}</span><span>{1}</span></div>";
                var eq2 = eq4;
                this.AddDescription(line2,
                    string.Format(eq2,
                    currency.Format(f.RisikomengeSplitted()),
                    currency.Format(f.conditionalergebnis), description,doc.Planungen[0].enddate.AddYears(doc.UWParameter.RealRepresentativePeriod(f.tvperiod)).ToString("yyyy")),
                    f.um.Variationskoeffzient());
            }
            // The risk price is shown as (Marktrendite − rlz) divided by f.rm.Normal(1 − niveau,
            // Marktrendite, DevMR), with each value printed to one decimal percent, so 0.08 and
            // 0.02 print as "8.0%-2.0%".
            this.AddDescription("Risikopreis",
                string.Format("<offset><base><symbol>lambda</symbol></base><sub>P</sub></offset>=<div><span><offset><base><tilde>r</tilde></base><sub>M</sub><super>e</super></offset>-<offset><base>r</base><sub>f</sub></offset></span><offset><base><tilde>r</tilde></base><sub>M</sub><super>R,p</super></offset></div><span style=\"align:MiddleLeft\">=</span><div><span><offset><base><tilde>r</tilde></base><sub>M</sub><super>e</super></offset>-<offset><base>r</base><sub>f</sub></offset></span><span>{3}(<offset><base><tilde>r</tilde></base><sub>M</sub></offset>)</span></div>=<div style=\"vertical-align:middle\"><span>{0:0.0%}-{1:0.0%}</span><span>{2:0.0%}</span></div>", f.Marktrendite, f.rlz, f.rm.Normal(1 - f.niveau, f.Marktrendite, f.DevMR), description),
                f.Risikopreis(), f.rm.MitNiveau(), doc.UWParameter.Niveau);
            // The displayed rate is (1 + rf) / (1 − λ·V·d) − 1. For example, rf 0.02, λ 0.5, V 0.2
            // and d 1.0 give 1.02 / 0.9 − 1 ≈ 13.3%. The value stored with the entry comes from
            // f.Diskontierungssatz().
            this.AddDescription("RisikodjustierterDiskontierungszinssatz",
                string.Format("<offset><base>k</base><super>rA</super></offset>=<div><span>1+<offset><base>r</base><sub>f</sub></offset></span><span>1-<offset><base><symbol>lambda</symbol></base><sub>P</sub></offset><symbol>bull</symbol><offset><base>V</base><sub>i</sub></offset><symbol>bull</symbol>d</span></div><span style=\"align:MiddleLeft\">-1 =</span><div style=\"vertical-align:middle\"><span>1+{0:0.0%}</span><span>1-{1:0.00}<symbol>bull</symbol>{2:0.00}<symbol>bull</symbol>{3:0.0}</span></div>-1",
                    f.rlz, f.Risikopreis(), f.um.Variationskoeffzient(), f.d),
                f.Diskontierungssatz());
            // This entry has no formula and carries only f.ptv and its label.
            this.AddDescription("PDTV", string.Empty, f.ptv, f.ptvlabel);
            // Placeholder {1} (w2) appears twice, so k 10%, w 1% and p 2% read 10.0% − 1.0% +
            // 2.0%·(1 + 1.0%) ≈ 11.0%.
            this.AddDescription("DiskontierungszinsTV", string.Format("<offset><base>i</base><sub>TV</sub></offset>=<offset><base>k</base><super>rA</super></offset>-<offset><base>w</base><sub>TV</sub></offset>+<offset><base>p</base><sub>TV</sub></offset><symbol>bull</symbol>(1+<offset><base>w</base><sub>TV</sub></offset>)={0:0.0%}-{1:0.0%}+{2:0.0%}*(1+{1:0.0%})", f.Diskontierungssatz(), f.w2, f.ptv), f.Diskontierungszins());
            // The multiple is shown as the reciprocal of the TV rate, so 11.0% gives about 9.07.
            // The cast requires f.Modell to be a UWDCF at run time; any other type throws
            // InvalidCastException.
            this.AddDescription("TerminalValueMultiple",
                string.Format("<offset><base>m</base><sub>TV</sub></offset>=<div><span>1</span><offset><base>i</base><sub>TV</sub></offset></div>=<div style=\"vertical-align:middle\"><span>1</span><span>{0:0.0%}</span></div>", f.Diskontierungszins()),
                ((UWDCF)f.Modell).TerminalValueMultiple());
            // The flags on result decide which tax factors and value entries follow.
            var result = Ergebnisbezug.Create(doc.UWParameter, null);
            var text = new List<string>();
            text.Add("<offset><base>E</base><sub>t</sub></offset>");
            // text collects the factor symbols and k multiplies the matching rates. With
            // Steuersatz2 0.3, steuersatz0 0.5 and PslSteuer 0.25, k = 0.85 · 0.75 = 0.6375, which
            // prints as "63.8%".
            double k = 1;
            if (!result.OhneSteuer)
            {
                text.Add("(1-s*s0)");
                k *= 1 - doc.UWParameter.Steuersatz2 * doc.UWParameter.steuersatz0;
            }
            if (doc.UWParameter.HasPslSteuer())
            {
                text.Add("(1-<offset><base>s</base><sub>P</sub></offset>)");
                k *= 1 - doc.UWParameter.PersoenlicheSteuer.PslSteuer;
            }
            // The numeric product is appended only when at least one tax factor was added; with no
            // factors the entry is just E_t with nothing after it.
            var plus = (text.Count <= 1 ? string.Empty : " = " + text[0] + " * " + k.ToString("0.0%"));
            this.AddDescription("ZahlungNachSteuer", OD.OutcomeSymbol("ZahlungNachSteuer") + " = " + string.Join("*", text.ToArray()) + plus, string.Empty);

            // This branch adds the discounted-sum value formula and, further on, the NBV and
            // pension entries; the else branch adds neither.
            if (!result.OhneNBV)
            {
                this.AddDescription("Unternehmenswert",
                    OD.OutcomeSymbol("Unternehmenswert") + " = <sum style=\"vertical-align:middle\"><indexfrom>t=1</indexfrom><indexto>TV-1</indexto><vector><div><offset><base><tilde>Z</tilde></base><super>e</super><sub>t</sub></offset><offset><base><bracket>1+<offset><base>k</base><super>rA</super></offset></bracket></base><super>t</super></offset></div></vector></sum><span style=\"align:MiddleCenter\">+</span><div style=\"align:MiddleCenter\"><span>1</span><offset><base><bracket>1+<offset><base>k</base><super>rA</super></offset></bracket></base><super>TV-1</super></offset></div><symbol style=\"align:MiddleCenter\">bull</symbol><div style=\"vertical-align:middle\"><offset><base><tilde>Z</tilde></base><super>e</super><sub>TV</sub></offset><offset><base>i</base><sub>TV</sub></offset></div>", ((UWDCF)f.um).GesamtunternehmenswertOhneSteuer());
                if (!result.OhneTS)
                {
                    // The tax shield formula uses the mean "zinsaufwendungen" at f.tvperiod over
                    // (k + ptv), multiplied by Steuersatz2 · steuersatz0b.
                    this.AddDescription("TaxShield",
                        string.Format(OD.OutcomeSymbol("TaxShield") + " = <div><offset><base>Zinsaufwand</base><sub>TV</sub></offset><span><offset><base>k</base><super>rA</super></offset>+<offset><base>p</base><sub>TV</sub></offset></span></div><symbol>bull</symbol>s<symbol>bull</symbol>s0b=<div>{0}<span>{1:0.0%}+{2:0.0%}</span></div><symbol>bull</symbol>{3:0.0%}",
                        currency.Format(f.MeanResult("zinsaufwendungen", f.tvperiod)), f.Diskontierungssatz(), f.ptv, doc.UWParameter.Steuersatz2 * doc.UWParameter.steuersatz0b),
                        ((UWDCF)f.um).TaxShield());

                    this.AddDescription("UnternehmenswertTaxShield",
                        OD.OutcomeSymbol("UnternehmenswertTaxShield") + " =<offset><base>U</base><sub>0</sub></offset>+<offset><base>TS</base></offset>", 
                        ((UWDCF)f.um).GesamtunternehmenswertInklSteuer());
                    // The value at the valuation date is shown compounded by (1 + k) raised to the
                    // distance to the date divided by 365.
                    this.AddDescription("UnternehmenswertZumStichtag", OD.OutcomeSymbol("UnternehmenswertZumStichtag") + "=<offset><base>U</base><sub>0,TS</sub></offset><symbol>bull</symbol><offset><base><bracket>1+<offset><base>k</base><super>rA</super></offset></bracket></base><super><div><offset><base>Abstand zum Stichtag</base></offset><offset><base>365</base></offset></div></super></offset>", ((UWDCF)f.um).GesamtunternehmenswertInklSteuerStichtag());
                }
                else 
                {
                    // Without a tax shield, the formula shows U_0 in place of U_0,TS.
                    this.AddDescription("UnternehmenswertZumStichtag", OD.OutcomeSymbol("UnternehmenswertZumStichtag") + "=<offset><base>U</base><sub>0</sub></offset><symbol>bull</symbol><offset><base><bracket>1+<offset><base>k</base><super>rA</super></offset></bracket></base><super><div><offset><base>Abstand zum Stichtag</base></offset><offset><base>365</base></offset></div></super></offset>", ((UWDCF)f.um).GesamtunternehmenswertInklSteuerStichtag());
                }
                // The markup shows a linear interpolation, Ist + (1 − Ist) · distance / 365, so
                // 100 and 130 at 73 days read 100 + 30 · 0.2 = 106.
                this.AddDescription("NettobankverbindlichkeitenZumStichtag", string.Format(OD.OutcomeSymbol("NettobankverbindlichkeitenZumStichtag") + " =<offset><base>NBV</base><sub>Ist</sub></offset>+(<offset><base>NBV</base><sub>1</sub></offset>-<offset><base>NBV</base><sub>Ist</sub></offset>)<symbol style=\"align:MiddleCenter\">bull</symbol><div style =\"vertical-align:middle\"><offset><base>Abstand zum Stichtag</base></offset><offset><base>365</base></offset></div>, "), ((UWDCF)f.um).nettobankverbindlichkeitenZumStichtag());
                this.AddDescription("PensionsrueckstellungenZumStichtag", string.Format(OD.OutcomeSymbol("PensionsrueckstellungenZumStichtag") + " =<offset><base>PensRstl</base><sub>Ist</sub></offset>+(<offset><base>PensRstl</base><sub>1</sub></offset>-<offset><base>PensRstl</base><sub>Ist</sub></offset>)<symbol style=\"align:MiddleCenter\">bull</symbol><div style =\"vertical-align:middle\"><offset><base>Abstand zum Stichtag</base></offset><offset><base>365</base></offset></div>, "), ((UWDCF)f.um).pensionsrueckstellungenZumStichtag());
                // This entry, like the two final ones, carries no formula, only its value.
                this.AddDescription("FundamentalerWertderZahlungmitSteuer", string.Empty, ((UWDCF)f.um).FundamentalerWertZahlungMitsteuer());
            }
            else
            {
                // Here the fundamental value is shown as equal to the Unternehmenswert symbol, and
                // its value is GesamtunternehmenswertOhneSteuer.
                this.AddDescription("FundamentalerWertderZahlung",OD.OutcomeSymbol("FundamentalerWertderZahlung") + " = " + string.Format(OD.OutcomeSymbol("Unternehmenswert")), ((UWDCF)f.um).GesamtunternehmenswertOhneSteuer());
                if (!result.OhneTS)
                {
                    this.AddDescription("TaxShield",
                        string.Format(OD.OutcomeSymbol("TaxShield") + " = <div><offset><base>Zinsaufwand</base><sub>TV</sub></offset><span><offset><base>k</base><super>rA</super></offset>+<offset><base>p</base><sub>TV</sub></offset></span></div><symbol>bull</symbol>s<symbol>bull</symbol>s0b=<div>{0}<span>{1:0.0%}+{2:0.0%}</span></div><symbol>bull</symbol>{3:0.0%}",
                        currency.Format(f.MeanResult("zinsaufwendungen", f.tvperiod)), f.Diskontierungssatz(), f.ptv, doc.UWParameter.Steuersatz2 * doc.UWParameter.steuersatz0b),
                        ((UWDCF)f.um).TaxShield());

                    this.AddDescription("UnternehmenswertTaxShield", OD.OutcomeSymbol("UnternehmenswertTaxShield") + " =<offset><base>U</base><sub>0</sub></offset>+<offset><base>TS</base></offset>", ((UWDCF)f.um).GesamtunternehmenswertInklSteuer());
                    this.AddDescription("UnternehmenswertZumStichtag", OD.OutcomeSymbol("UnternehmenswertZumStichtag") + "=<offset><base>U</base><sub>0,TS</sub></offset><symbol>bull</symbol><offset><base><bracket>1+<offset><base>k</base><super>rA</super></offset></bracket></base><super><div><offset><base>Abstand zum Stichtag</base></offset><offset><base>365</base></offset></div></super></offset>", ((UWDCF)f.um).GesamtunternehmenswertInklSteuerStichtag());
                }
                else
                {
                    this.AddDescription("UnternehmenswertZumStichtag", OD.OutcomeSymbol("UnternehmenswertZumStichtag") + "=<offset><base>U</base><sub>0</sub></offset><symbol>bull</symbol><offset><base><bracket>1+<offset><base>k</base><super>rA</super></offset></bracket></base><super><div><offset><base>Abstand zum Stichtag</base></offset><offset><base>365</base></offset></div></super></offset>", ((UWDCF)f.um).GesamtunternehmenswertInklSteuerStichtag());
                }
            }
            // Both branches end with these two entries, whose values come from f.uf.
            this.AddDescription("eigenkapitalZumStichtag", string.Empty, f.uf.EigenkapitalZumStichtag());
            this.AddDescription("FundamentalerUnternehmenswertBewertungsstichtag", string.Empty, f.uf.FundamentalerWertStichtag());
        }
    }
}
