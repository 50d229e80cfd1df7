/*
 * Builds the description lines that explain the WACC enterprise value for the WACC4 context. Each
 * line pairs a formula, written as markup with numbers formatted into it, with the computed value
 * from the FormulasWACC object or the document. The lines cover the terminal-value PD, the
 * discount rate and the multiple, and the after-tax payment with tax factors built from the
 * parameters. They end with the fundamental value chain, where the debt and pension rows appear
 * only when the result reference is not OhneNBV.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using teldarel.data;
using Evdavik.Aggr;

namespace norlebex.UWert.Reports
{
    /// <summary>
    /// WACC unternehmenswert
    /// </summary>
    public class OutcomeReportWACC4 : OutcomeReportDefinition
    {
        public OutcomeReportWACC4(UWDocument doc, FormulasWACC f)
            :base()
        {
            context = "WACC4";
            Fill(doc, f);
        }

        public void Fill(UWDocument doc, FormulasWACC f)
        {
            // The label produced by BedPD for ptv is shown next to the value.
            AddDescription("PDTV", string.Empty, f.ptv, f.ptvlabel);
            // The formula shows Diskontierungssatz - w2 + ptv * (1 + w2) with the actual rates
            // inserted. The value column, however, is f.Diskontierungszins(), which is 1 /
            // TerminalValueMultiple.
            AddDescription("DiskontierungszinsTV",
                string.Format("<offset><base>i</base><sub>TV</sub></offset>=<offset><base>k</base><super>rA</super></offset>-<offset><base>w</base><sub>TV</sub></offset>+<offset><base>p</base><sub>TV</sub></offset><symbol>bull</symbol>(1+<offset><base>w</base><sub>TV</sub></offset>)={0:0.0%}-{1:0.0%}+{2:0.0%}*(1+{1:0.0%})",
                f.Diskontierungssatz(), f.w2, f.ptv),
                f.Diskontierungszins());
            // The multiple is the reciprocal of the terminal discount rate, so a rate of 8% gives
            // 12.5.
            AddDescription("TerminalValueMultiple",
                string.Format("<offset><base>m</base><sub>TV</sub></offset>=<div><span>1</span><offset><base>i</base><sub>TV</sub></offset></div>=<div style=\"vertical-align:middle\"><span>1</span><span>{0:0.0%}</span></div>", f.Diskontierungszins()),
                 ((UWDCF)f.Modell).TerminalValueMultiple());

            Ergebnisbezug eb = Ergebnisbezug.Create(doc.UWParameter, null);
            List<string> Formulas = new List<string>();
            Formulas.Add("<offset><base>E</base><sub>t</sub></offset>");
            // mean is the product of the tax factors that apply, and Formulas holds their matching
            // symbols. With Steuersatz2 0.3, steuersatz0 1.0 and a personal tax of 0.25, mean is
            // 0.7 * 0.75 = 0.525.
            double mean = 1.0;
            if (!eb.OhneSteuer)
            {
                Formulas.Add("(1-s*s0)");
                mean *= 1.0 - doc.UWParameter.Steuersatz2 * doc.UWParameter.steuersatz0;
            }
            if (doc.UWParameter.HasPslSteuer())
            {
                Formulas.Add("(1-<offset><base>s</base><sub>P</sub></offset>)");
                mean *= 1.0 - doc.UWParameter.PersoenlicheSteuer.PslSteuer;
            }
            // The numeric form "= E_t * 52.5%" is added only when at least one tax factor was
            // added after E_t.
            string extension = Formulas.Count <= 1 ? string.Empty : " = " + Formulas[0] + " * " + mean.ToString("0.0%");
            AddDescription("ZahlungNachSteuer",
                OutcomeDefinitions.Instance.outcome["ZahlungNachSteuer"].symbol + " = " + string.Join("*", Formulas.ToArray()) + extension,
                string.Empty);

            // When OhneNBV is not set, the enterprise value is shown with its sum formula,
            // followed by the net bank debt and pension provision amounts that are subtracted from
            // it.
            if (!eb.OhneNBV)
            {
                AddDescription("Unternehmenswert",
                    OutcomeDefinitions.Instance.outcome["Unternehmenswert"].symbol + " = <sum style=\"vertical-align:middle\"><indexfrom>t=1</indexfrom><indexto>TV-1</indexto><vector><div><offset><base><tilde>Z</tilde></base><super>e</super><sub>t</sub></offset><offset><base><bracket>1+<offset><base>k</base><super>rA</super></offset></bracket></base><super>t</super></offset></div></vector></sum><span style=\"align:MiddleCenter\">+</span><div style=\"align:MiddleCenter\"><span>1</span><offset><base><bracket>1+<offset><base>k</base><super>rA</super></offset></bracket></base><super>TV-1</super></offset></div><symbol style=\"align:MiddleCenter\">bull</symbol><div style=\"vertical-align:middle\"><offset><base><tilde>Z</tilde></base><super>e</super><sub>TV</sub></offset><offset><base>i</base><sub>TV</sub></offset></div>", f.uf.GesamtunternehmenswertOhneSteuer());
                AddDescription("Nettobankverbindlichkeiten", string.Empty, doc.ist_nettobankverbindlichkeiten);
                AddDescription("Pensionsrueckstellungen", string.Empty, doc.ist_pensionsrueckstellungen);
            }
            // Net bank debt is subtracted in the formula only when OhneNBV is not set. Pension
            // provisions are subtracted only when, in addition, usepensionskosten is on.
            AddDescription("FundamentalerWertderZahlung",
                OutcomeDefinitions.Instance.outcome["FundamentalerWertderZahlung"].symbol + " = "
                + string.Format(OutcomeDefinitions.Instance.outcome["Unternehmenswert"].symbol + "{0}{1}",
                eb.OhneNBV ? string.Empty : " - " + OutcomeDefinitions.Instance.outcome["Nettobankverbindlichkeiten"].symbol,
                eb.OhneNBV || !doc.UWParameter.usepensionskosten ? string.Empty : " - " + OutcomeDefinitions.Instance.outcome["Pensionsrueckstellungen"].symbol),
                f.uf.FundamentalerWertZahlungMitsteuer());
            AddDescription("eigenkapital", string.Empty, doc.ist_eigenkapital);
            AddDescription("FundamentalerWertmitSteuer", string.Empty, f.um.Unternehmenswert());
            AddDescription("FundamentalerUnternehmenswertBewertungsstichtag", string.Empty, f.uf.FundamentalerWertStichtag());
        }
    }
}
