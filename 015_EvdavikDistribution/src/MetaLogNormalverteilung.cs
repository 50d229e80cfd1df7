/*
 * Factory marked with the key "MetaLogNormal". It creates a VerteilungMetaLogNormal parameter set
 * and its editor, and builds a log-normal distribution from the expected value and the absolute
 * deviation.
 */
using Evdavik.Destiny;
using System.Windows.Forms.DataVisualization.Charting;

namespace Evdavik.Distribution
{
    /// <summary>
    /// Beschreibt die Normalverteilung und liefert Verteilungsfunktionen
    /// </summary>
    [Distribution("MetaLogNormal")]
    public class MetaLogNormalverteilung : DistributionFactory
    {
        public override Illustration CreateIllustration()
        {
            return new VerteilungMetaLogNormal() { Name = Name };
        }

        public override IDistributionControl CreateControl()
        {
            return new EditorMetaLogNormal();
        }

        public override IDistribution CreateDistribution(Illustration fd)
        {
            // The parameter set is read as IllustrateLogNormal. Empty input gives Constant.Zero.
            IllustrateLogNormal n = (IllustrateLogNormal)fd;
            if (n.IsEmpty()) return Constant.Zero;
            return new LogNormalDistribution(n.ew, n.DevAbsolute);
        }

        public override System.Windows.Forms.DataVisualization.Charting.Series SchemeChart(Illustration parameter)
        {
            // No preview chart is offered, so callers get null.
            return null;
        }
    }
}
