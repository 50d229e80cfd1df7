// using Evdavik.Infrastructure.Extensions;
// using Evdavik.Infrastructure.Language;
// using Evdavik.Infrastructure.Tables;
using Evdavik.Render;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
// using teldarel.xirr;
using teldarel.MJPlanung;

namespace norlebex.UWert.Reports
{
    /// <summary>
    /// Builds the key-results summary when constructed: it sets the context first, then Fill adds a
    /// header and one entry per figure, read from the document parameters and from the shared
    /// formula object.
    /// </summary>
    public class OutcomeReport1 : OutcomeReportDefinition
    {
        public OutcomeReport1(UWDocument doc, FormulasVariationskoeffizient f)
        {
            this.context = "Variationskoeffizient1";

            Fill(doc, f);
        }


        public void Fill(UWDocument doc, FormulasVariationskoeffizient f)
        {

            /// zusammenfassung in Stichpunkten
            Add(new HeaderLine("Wichtige Ergebnisse auf einen Blick"));
            Add("stichtag", doc.UWParameter.stichtag);
            Add("FunSzB", f.uf.FundamentalerWertStichtag());
            Add("gewKK", f.Diskontierungssatz());
            Add("Variationskoeffizient", f.um.Variationskoeffzient());
            // The cumulative default probability is passed together with its label as a supporting
            // value.
            Add("KumAusfallBisTV", f.PDkum, f.PDkumlabel);
            Add("DJAusfallBisTV", f.AverageDefault());
            // The rating scale is looked up by the scale name in the current risk options. If
            // Classify returns null for the average default probability, ?. passes a null rating
            // to Add.
            var scet = FinanzratingFunction.rconstants.Scale(Evdavik.Aggr.SimOptions.RisikoOptions().scalename);
            Add("angemessenesRating", scet.Classify(f.AverageDefault())?.rating);
        }


    }
}
