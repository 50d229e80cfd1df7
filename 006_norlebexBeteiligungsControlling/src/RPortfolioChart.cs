/*
 * Sets up a chart with titled, arrowed axes and plots one row of points that all share one size.
 * Each SetData call replaces the previous row and rescales both axes, so the axis labels fit the
 * new data.
 */
namespace norlebex.BeteiligungsControlling
{
    using Evdavik.Controls;
    using Evdavik.Elements.Chart;
    using Evdavik.Formatting;
    using Evdavik.Render;
    using System.Drawing;

    public class RPortfolioChart : ChartDef
    {
        public RPortfolioChart(string titel, string xtitel, string ytitel, bool printing)
        {
            base.titel.Text = titel;
            base.YAxis.Titel.Text = ytitel;
            base.XAxis.Titel.Text = xtitel;
            base.XAxis.witharrow = true;
            base.YAxis.witharrow = true;
            base.titel.Font = new Font("Arial", 10f, FontStyle.Bold);
            base.XAxis.Titel.Font = new Font("Arial", 9f, FontStyle.Regular);
            base.YAxis.Titel.Font = new Font("Arial", 9f, FontStyle.Regular);
        }
        protected override void DrawChartOnTop(Graphics g)
        {
        }

        public override void ScaleXAxis()
        {
            base.ScaleXAxis();
            // Labels are generated after the base scaling, so they follow the axis range that was
            // just computed.
            AutoLabels(base.XAxis);
        }

        public override void ScaleYAxis()
        {
            base.ScaleYAxis();
            AutoLabels(base.YAxis);
        }

        public void SetData(float x, float y)
        {
            this.SetData(new PointF[] { new PointF(x, y) });
        }

        public void SetData(PointF[] points)
        { 
            // Clearing first means points from an earlier call are not drawn alongside the new
            // ones.
            this.ClearRows();
            PointChartRow row = new PointChartRow
            {
                Length = points.Length
            };
            int lastPoint = points.Length - 1;
            for (int i = 0; i <= lastPoint; i++)
            {
                row[i] = points[i];
                row.pointsize[i] = 6f;
            }
            this.AddRow(row);
            this.ScaleYAxis();
            this.ScaleXAxis();
        }
    }
}
