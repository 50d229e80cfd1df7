/*
 * Factory marked with the key "MetaNormal". It creates a VerteilungMetaNormal parameter set, whose
 * expected value and deviation are each built into a distribution.
 */
using Evdavik.Destiny;

namespace Evdavik.Distribution
{
    /// <summary>
    /// Beschreibt die Normalverteilung und liefert Verteilungsfunktionen
    /// </summary>
    [Distribution("MetaNormal")]
    public class MetaNormalverteilung : DistributionFactory
    {
        public override Illustration CreateIllustration()
        {
            return new VerteilungMetaNormal() { Name = Name };
        }

        public override IDistributionControl CreateControl()
        {
            return new EditorMetaLogNormal();
        }

        public override IDistribution CreateDistribution(Illustration fd)
        {
            VerteilungMetaNormal n = (VerteilungMetaNormal)fd;
            // Empty input gives Constant.Zero. Otherwise the two parameter distributions are
            // combined into a MetaNormalDistribution.
            if (n.IsEmpty()) return Constant.Zero;
            return new MetaNormalDistribution(n.ew.CreateDistribution(), n.DevAbsolute.CreateDistribution());
        }

        public override System.Windows.Forms.DataVisualization.Charting.Series SchemeChart(Illustration parameter)
        {
            // No preview chart is offered, so callers get null.
            return null;
        }
    }
}
