// using Evdavik.Infrastructure.Extensions;
// using Evdavik.Infrastructure.Language;
// using Evdavik.Infrastructure.Tables;
using Evdavik.Render;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
// using teldarel.xirr;
using teldarel.MJPlanung;
using Evdavik.Properties;
using Evdavik.Documents;
using Evdavik.Infrastructure;

namespace norlebex.UWert.Reports
{
    /// <summary>
    /// Collects plausibility checks: terminal-period returns and retention, implied rates, cost of
    /// debt, betas and value multiples, drawn from formula results and the last annual statement.
    /// </summary>
    public class OutcomeReportPlausibilitaet : OutcomeReportDefinition
    {
        public OutcomeReportPlausibilitaet(UWDocument doc, Formulas f)
        {
            this.context = "Variationskoeffizient6";

            Fill(doc, f);
        }



        public void Fill(UWDocument doc, Formulas f)
        {
            // The conditional and mean lookups below use the terminal period, while the multiples
            // use period 0.
            int tvperiod = doc.TVPeriod;

            Add(new HeaderLine("Plausibilitätsprüfung"));

            // 4.4 Gewinnvortrag im TW
            Add("bedingteROCETV", f.ErgebnisConditional("GKR_ROCE", tvperiod));
            Add("EigenkapitalrenditeNachSteuernTV", f.MeanResult("EigenkapitalrenditeNachSteuern", tvperiod));
            Add("GewinnvortragTV", f.MeanResult("Gewinnvortrag", tvperiod));
            // The implied payout ratio is one minus the second-phase growth divided by the
            // conditional ROCE: growth of 0.02 with a ROCE of 0.10 gives 0.8.
            Add("ImpliziteAusschüttungsquoteTV", 1 - doc.Wachstum.WachstumsrateUmsatz2 / f.ErgebnisConditional("GKR_ROCE", tvperiod));


            // 4.5 Kappungsgrenze
            Add("Inflation", doc.UWParameter.inflationsrate);

            // 4.6 Kontrolle über den implizierten Diskontierungssatz
            var fk_zssatz = f.MeanResult("ImpliziterZinssatz", tvperiod);
            Add("FKZinssatz", fk_zssatz);
            // Derived from ptv, the mean implied interest rate and rlz, and negated before it is
            // added.
            Add("RR", -((1 - f.ptv + fk_zssatz) * ((1 + fk_zssatz) * doc.UWParameter.rlz - (f.ptv + fk_zssatz)) / (f.ptv + fk_zssatz) / (1 + fk_zssatz)));

            // 4.7 Betakontrolle über FK-Zinssatz
            var fk_kostensatz = fk_zssatz * (1 - f.PDkum);
            Add("FKKostensatz", fk_kostensatz);
            var fkanfang = (Evdavik.Properties.PropertyProvider)doc.Jahresabschluesse.letzter();
            var fk = fkanfang["fremdkapital"];

            // Leverage, betas and multiples need the model to be a UWDCF. For any other model
            // type, the section ends after the cost of debt.
            UWDCF wdcf = f.Modell as UWDCF;
            if (wdcf != null)
            {
                Add("VerschuldungsgradzuMarktwerten", fk / wdcf.GesamtunternehmenswertOhneSteuer());

                var pensionsrueckstellungen = doc.ist_pensionsrueckstellungen;
                // Pension provisions drop out of the beta calculation when the result basis is
                // OhneNBV.
                if (Ergebnisbezug.Create(doc.UWParameter, null).OhneNBV) pensionsrueckstellungen = 0;

                // Total capital times the discount rate, minus equity at rlz, debt at its cost and
                // pensions at their rate, then divided by the market premium and by equity. Equity
                // 100, debt 50, no pensions, rate 0.08, rlz 0.02, debt cost 0.04 and market 0.07
                // give (12 − 4) / 0.05 / 100 = 1.6.
                double besalevered = (wdcf.FundamentalerWertZahlungMitsteuer() + fk + pensionsrueckstellungen) * f.Diskontierungssatz()
                    - (wdcf.FundamentalerWertZahlungMitsteuer() * doc.UWParameter.rlz + fk * fk_kostensatz + pensionsrueckstellungen * doc.UWParameter.pensionskostensatz);

                besalevered /= doc.UWParameter.RenditeMarktportfolio - doc.UWParameter.rlz;
                besalevered /= wdcf.FundamentalerWertZahlungMitsteuer();

                Add("Betalevered", besalevered);
                // With the same numbers, the unlevered beta is (0.08 − 0.02) / 0.05 = 1.2.
                Add("Betaunlevered", (f.Diskontierungssatz() - doc.UWParameter.rlz) / (doc.UWParameter.RenditeMarktportfolio - doc.UWParameter.rlz));

                // Multiples
                var fundamentalerWert = wdcf.FundamentalerWertStichtag();
                Add("KGV", fundamentalerWert / f.MeanResult("Jahresueberschuss", 0));
                Add("KCV", fundamentalerWert / f.MeanResult("cashflow", 0));
                Add("KBV", fundamentalerWert / fkanfang["eigenkapitalbilanziell"]);
                Add("KUV", fundamentalerWert / fkanfang["umsatz"]);
                Add("EBITMultiple", wdcf.FundamentalerWertStichtag() / fkanfang["EBIT"]);
                Add("EBITDAMultiple", wdcf.FundamentalerWertStichtag() / fkanfang["EBITDA"]);
            }
        }
    }

}
