/*
 * Factory marked with the key "pert". It pairs an IllustratePert parameter set with its editor and
 * turns that set into a distribution; CreateDistribution casts its argument back to the type made
 * by CreateIllustration.
 */
using Evdavik.Destiny;
using System.Windows.Forms.DataVisualization.Charting;

namespace Evdavik.Distribution
{
    /// <summary>
    /// Beschreibt die Pert-Verteilung und liefert Belegungsfunktionen
    /// </summary>
    [Distribution("pert")]
    public class BetaPertverteilung : DistributionFactory
    {
        public override Illustration CreateIllustration()
        {
            return new IllustratePert() { Name = Name };
        }

        public override IDistributionControl CreateControl()
        {
            return new EditorPert();
        }

        public override IDistribution CreateDistribution(Illustration fd)
        {
            IllustratePert p = (IllustratePert)fd;
            // Empty parameters give the shared Constant.Zero. Equal minimum, mode and maximum,
            // e.g. 5, 5 and 5, collapse to a constant 5 rather than a PERT of zero width.
            if (p.IsEmpty()) return Constant.Zero;
            if (p.Min == p.Max && p.Min == p.Mod)
                return new Constant(p.Max);
            return new PERTDistribution(p.Min, p.Mod, p.Max, p.lambda);
        }

        public override System.Windows.Forms.DataVisualization.Charting.Series SchemeChart(Illustration parameter)
        {
            // No preview series is built for this distribution, so callers get null.
            return null;
        }
    }
}
