// using Evdavik.Infrastructure.Extensions;
// using Evdavik.Infrastructure.Language;
// using Evdavik.Infrastructure.Tables;
using Evdavik.Render;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
// using teldarel.xirr;
using teldarel.MJPlanung;
using Evdavik.Properties;

namespace norlebex.UWert.Reports
{
    /// <summary>
    /// Accepts any FormulasDCF; the variation-coefficient report passes its
    /// FormulasVariationskoeffizient here. Fill compares the purchase price with the fundamental
    /// value and reports enterprise-value multiples.
    /// </summary>
    public class OutcomeReport1b : OutcomeReportDefinition
    {
        public OutcomeReport1b(UWDocument doc, FormulasDCF f)
        {
            this.context = "Variationskoeffizient1b";

            Fill(doc, f);
        }
        public void Fill(UWDocument doc, FormulasDCF f)
        {

            /// zusammenfassung in Stichpunkten
            Add(new HeaderLine("Bewertungsfehler auf dem Markt"));
            Add("RealisierbarerMarktpreis", doc.UWParameter.kaufpreis);
            // The price is compared as a difference and as a ratio minus one: a purchase price of
            // 120 against a fundamental value of 100 gives 20 and 0.2.
            Add("AbsoluterPreisWertDifferenz", doc.UWParameter.kaufpreis - f.uf.FundamentalerWertStichtag());
            Add("RelativerPreisWertDifferenz", doc.UWParameter.kaufpreis / f.uf.FundamentalerWertStichtag() - 1);

            /// zusammenfassung in Stichpunkten
            Add(new HeaderLine("Wertkennzahlen"));
            Add("EnterpriseValue", f.uf.EnterpriseValue());
            // Divides the enterprise value by EBIT or EBITDA of the last annual statement, read
            // through the PropertyProvider indexer. An enterprise value of 500 with EBIT of 50
            // gives 10.
            Add("EnterpriseValueEBIT", f.uf.EnterpriseValue() / ((PropertyProvider)doc.Jahresabschluesse.letzter())["EBIT"]);
            Add("EnterpriseValueEBITDA", f.uf.EnterpriseValue() / ((PropertyProvider)doc.Jahresabschluesse.letzter())["EBITDA"]);
        }

    }
}
