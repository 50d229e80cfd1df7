/*
 * Factory marked with the key "MetaParetoNormal". Its parameters are themselves parameter sets:
 * the expected value, deviation, power and limit are each turned into a distribution, and the four
 * are combined into one MetaParetoNormalDistribution.
 */
using Evdavik.Destiny;

namespace Evdavik.Distribution
{
    /// <summary>
    /// Beschreibt die Meta-Pareto-Normal-Verteilung und liefert Belegungsfunktionen
    /// </summary>
    [Distribution("MetaParetoNormal")]
    public class MetaNormalParetoNormalVerteilung : DistributionFactory
    {
        public override Illustration CreateIllustration()
        {
            return new VerteilungMetaParetoNormal() { Name = Name };
        }

        public override IDistributionControl CreateControl()
        {
            return new EditorMetaParetoNormal();
        }

        public override IDistribution CreateDistribution(Illustration fd)
        {
            VerteilungMetaParetoNormal p = (VerteilungMetaParetoNormal)fd;
            // Empty parameters, or a missing power or limit, give the shared zero constant.
            if (p.IsEmpty() || p.potenz == null || p.grenze == null) return Constant.Zero;
            // Each parameter is built into its own distribution, so every input of the combined
            // distribution is a distribution rather than a single number.
            return new MetaParetoNormalDistribution(p.ew.CreateDistribution(), p.DevAbsolute.CreateDistribution(), p.potenz.CreateDistribution(), p.grenze.CreateDistribution());
        }

        public override System.Windows.Forms.DataVisualization.Charting.Series SchemeChart(Illustration parameter)
        {
            // No preview chart is offered, so callers get null.
            return null;
        }
    }
}
