/*
 * Factory marked with the key "uniform". It turns an IllustrateUniform parameter set into an
 * interval distribution. For the preview it returns an area series that outlines the flat density.
 */
using Evdavik.Destiny;
using System.Windows.Forms.DataVisualization.Charting;

namespace Evdavik.Distribution
{
    /// <summary>
    /// Beschreibt die Gleichverteilung und liefert Belegungsfunktionen
    /// </summary>
    [Distribution("uniform")]
    public class Gleichverteilung : DistributionFactory
    {
        public override Illustration CreateIllustration()
        {
            return new IllustrateUniform() { Name = Name };
        }

        public override IDistributionControl CreateControl()
        {
            return new EditorUniform();
        }

        public override IDistribution CreateDistribution(Illustration fd)
        {
            IllustrateUniform c = (IllustrateUniform)fd;
            // Empty parameters give Constant.Zero. Otherwise the interval is passed as start and
            // width, e.g. CMin 10 and CMax 30 give start 10 and width 20.
            if (c.IsEmpty())
                return Constant.Zero;
            else
                return new SchadensverteilungIntervall(c.CMin(), c.CMax() - c.CMin());
        }

        public override System.Windows.Forms.DataVisualization.Charting.Series SchemeChart(Illustration parameter)
        {
            IllustrateUniform p = parameter as IllustrateUniform;
            Series s = new Series();
            s.ChartType = SeriesChartType.Area;
            // A zero-width interval has no area, so it is drawn as a vertical line of height 1 at
            // the midpoint.
            if (p.CWidth() == 0)
            {
                s.Points.AddXY(p.CMitte(), 0);
                s.Points.AddXY(p.CMitte(), 1);
            }
            else
            {
                // The four points trace a rectangle of height 1 from CMin to CMax, starting and
                // ending on the axis.
                s.Points.AddXY(p.CMin(), 0);
                s.Points.AddXY(p.CMin(), 1);
                s.Points.AddXY(p.CMax(), 1);
                s.Points.AddXY(p.CMax(), 0);
            }
            return s;
        }
    }
}
