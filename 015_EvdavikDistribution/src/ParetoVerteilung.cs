/*
 * Factory marked with the key "pareto". It turns an IllustratePareto parameter set into a Pareto
 * distribution built from its power and limit.
 */
using Evdavik.Destiny;
using System.Windows.Forms.DataVisualization.Charting;

namespace Evdavik.Distribution
{
    /// <summary>
    /// Beschreibt die Pareto-Verteilung und liefert Belegungsfunktionen
    /// </summary>
    [Distribution("pareto")]
    public class ParetoVerteilung : DistributionFactory
    {
        public override Illustration CreateIllustration()
        {
            return new IllustratePareto() { Name = Name };
        }

        public override IDistributionControl CreateControl()
        {
            return new EditorPareto();
        }

        public override IDistribution CreateDistribution(Illustration fd)
        {
            IllustratePareto p = (IllustratePareto)fd;
            if (p.IsEmpty()) return Constant.Zero;
            // The power potenz becomes Beta and the limit grenze becomes Alpha.
            return new ParetoDistribution { Beta = p.potenz, Alpha = p.grenze };
        }

        public override System.Windows.Forms.DataVisualization.Charting.Series SchemeChart(Illustration parameter)
        {
            // No preview chart is offered, so callers get null.
            return null;
        }
    }
}
