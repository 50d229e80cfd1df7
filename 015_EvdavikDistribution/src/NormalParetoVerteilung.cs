/*
 * Factory marked with the key "normalpareto". It turns an IllustrateNormalPareto set into a
 * distribution from four plain numbers: expected value, absolute deviation, power and limit.
 */
using Evdavik.Destiny;
using System.Windows.Forms.DataVisualization.Charting;

namespace Evdavik.Distribution
{
    /// <summary>
    /// Beschreibt die Normal-Pareto-Verteilung und liefert Belegungsfunktionen
    /// </summary>
    [Distribution("normalpareto")]
    public class NormalParetoVerteilung : DistributionFactory
    {
        public override Illustration CreateIllustration()
        {
            return new IllustrateNormalPareto() { Name = Name };
        }

        public override IDistributionControl CreateControl()
        {
            return new EditorParetoNormal();
        }

        public override IDistribution CreateDistribution(Illustration fd)
        {
            IllustrateNormalPareto p = (IllustrateNormalPareto)fd;
            // Empty parameters give Constant.Zero. Otherwise the four values go into
            // SchadensverteilungParetoNormal unchanged, not built into distributions first.
            if (p.IsEmpty()) return Constant.Zero;
            return new SchadensverteilungParetoNormal(p.ew, p.DevAbsolute, p.potenz, p.grenze);
        }

        public override System.Windows.Forms.DataVisualization.Charting.Series SchemeChart(Illustration parameter)
        {
            // No preview chart is offered, so callers get null.
            return null;
        }
    }
}
