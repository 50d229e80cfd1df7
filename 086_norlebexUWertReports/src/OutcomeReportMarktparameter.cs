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
    /// Lists the market parameters of the alternative investment, plus one market portfolio figure
    /// derived from them.
    /// </summary>
    public class OutcomeReportMarktparameter : OutcomeReportDefinition
    {
        public OutcomeReportMarktparameter(UWDocument doc, Formulas f)
        {
            this.context = "Variationskoeffizient2a";

            Fill(doc, f);
        }

        public void Fill(UWDocument doc, Formulas f)
        {
            /// zusammenfassung in Stichpunkten
            Add(new HeaderLine("Marktparameter (alternatives Investment)"));
            Add("RLZ", doc.UWParameter.rlz);
            Add("RenditeMarktportfolio", doc.UWParameter.RenditeMarktportfolio);
            Add("DevMR", doc.UWParameter.DevMR);
            // Builds a risk-measure object from the configured Risikomass and evaluates its Normal
            // at the confidence level with the market return and DevMR. The result is added with
            // the measure and the level as supporting values.
            var rm = Risikomass.CreateRisikomass(doc.UWParameter.Risikomass);
            var x = rm.Normal(doc.UWParameter.Niveau,doc.UWParameter.RenditeMarktportfolio, doc.UWParameter.DevMR);
            Add("MarktportfolioeinesJahres", x, doc.UWParameter.Risikomass, doc.UWParameter.Niveau);
        }
    }
}
