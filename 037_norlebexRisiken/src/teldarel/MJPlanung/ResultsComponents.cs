// Result requests of the frames: cockpit figures (JAConfig Results / Topkennzahlen) and liquidity.
using System.Linq;
using Evdavik.Sim;
using Evdavik.Services;

namespace teldarel.MJPlanung
{
    /// <summary>Requests the cockpit results: each JAConfig result member with the statistics it asks for, plus the top key figures.</summary>
    public class CockpitResultsComponent : SimComponent
    {
        public override void CreateComponent(SimSetup setup) { }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            var cfg = Evdavik.Central.Instance.Catalog().JAConfig();
            var template = setup.PrepareTemplate.SimTemplate;
            foreach (var m in cfg.Results.SelectMany(g => g.members))
            {
                if (string.IsNullOrEmpty(m.position) || !template.HasTemplate(m.position)) continue;
                var r = new ResultRequest(m.position, ini.Period, ini.Alternative);
                r.Field.MitMittelwert = m.Mean || m.MWGrafik;
                r.Field.MitQuantilen = m.Quantil || m.QGrafik;
                r.Field.MitVerteilung = m.Verteilung;
                r.Field.ReverseNiveau = Evdavik.Aggr.Tools.TemplateAttributes.ReverseQuantilNiveau(template.GetTemplate(m.position)); // losses of a result are its lower end (Risikokennzahlen.RAC)
                ini.ResultInitializer.AddResult(r);
            }
            foreach (var m in cfg.Topkennzahlen.SelectMany(g => g.members))
            {
                if (!string.IsNullOrEmpty(m.position) && template.HasTemplate(m.position))
                    ini.ResultInitializer.AddResult(m.position, ini);
            }
        }
    }

    /// <summary>Requests the liquidity results (liquid funds, bank liabilities) of every period.</summary>
    public class LiquiditaetResultsComponent : SimComponent
    {
        public static readonly string[] Positionen = { "liquideMittel", "verbindlichkeitenBanken" };
        public override void CreateComponent(SimSetup setup) { }
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            var template = setup.PrepareTemplate.SimTemplate;
            foreach (var p in Positionen)
                if (template.HasTemplate(p))
                    ini.ResultInitializer.AddResult(p, ini);
        }
    }
}
