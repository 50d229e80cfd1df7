/*
 * Adds per-key-figure and overall financial rating results to a simulation's result set when a
 * static switch is on. For each filtered key figure and for Finanzrating a result request is made
 * for the period and alternative being initialized, with the quantile direction taken from that
 * member's template attributes.
 */
using Evdavik.Infrastructure.Attributes;
using Evdavik.Properties;
using Evdavik.Sim;

namespace teldarel.MJPlanung
{
    public class FinanzratingResultsComponent : SimComponent
    {
        /// <summary>
        /// Static and therefore shared by every component instance; when false, CreateEffects adds
        /// nothing.
        /// </summary>
        [ExternalSwitch("Finanzrating Quantile simulieren")]
        public static bool FinanzratingQuantileSimulieren = false;

        public override void CreateComponent(SimSetup setup)
        {
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            if (FinanzratingQuantileSimulieren)
            {
                ResultRequest r;
                var template = Evdavik.Services._GlobalTemplates.GlobalTemplates(Evdavik.Central.Instance).isttemplate.SourceTemplate;
                foreach (var n in FinanzratingFunction.rconstants.fkr().kennzahlen)
                {
                    var result = new ResultRequest(n.member, ini.Period, ini.Alternative);
                    result.Field.ReverseNiveau = Evdavik.Aggr.Tools.TemplateAttributes.ReverseQuantilNiveau(template.GetSafeTemplate(n.member));
                    ini.ResultInitializer.AddResult(result);
                }
                r = new ResultRequest("Finanzrating", ini.Period, ini.Alternative);
                r.Field.ReverseNiveau = Evdavik.Aggr.Tools.TemplateAttributes.ReverseQuantilNiveau(template.GetSafeTemplate("Finanzrating"));
                // Samples whose simulation aborted are recorded with rating value 5 for the
                // overall rating.
                r.Field.AbortedValue = 5;
                ini.ResultInitializer.AddResult(r);
            }
        }
    }
}
