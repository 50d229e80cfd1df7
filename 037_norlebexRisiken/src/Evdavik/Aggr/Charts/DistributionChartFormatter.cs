/*
 * Draws the distribution of one simulated result on a chart. AddSeries replaces every series with
 * one column series for the histogram classes, then adds vertical two-point line series for the
 * mean, an optional reference value and up to two quantiles. The lines are as tall as the highest
 * column and are labelled at the top with the value, formatted in the currency when one is given.
 */
using System;
using System.Drawing;
using System.Windows.Forms.DataVisualization.Charting;
using Evdavik.DropZone;
using Evdavik.Formatting;

namespace Evdavik.Aggr.Charts
{
    /// <summary>
    /// Distribution chart of a simulated result: the histogram as columns (frequency per class
    /// centre), the mean and up to two quantile levels as vertical lines.
    /// </summary>
    public class DistributionChartFormatter : ChartFormatter
    {
        public DistributionChartFormatter(Chart chart, IFormatProvider provider) : base(chart, provider) { }

        public override void Axis(ChartArea area)
        {
            area.AxisX.MajorGrid.LineColor = Color.LightGray;
            area.AxisY.MajorGrid.LineColor = Color.LightGray;
            // The y values are class frequencies, so they are shown as percentages.
            area.AxisY.LabelStyle.Format = "0.#%";
            // Results such as losses need not lie near zero, so the x axis fits their range.
            area.AxisX.IsStartedFromZero = false;
        }

        /// <summary>Replaces the chart's series by the histogram of result and its marker lines (NaN levels are left out).</summary>
        public void AddSeries(string name, Evdavik.DropZone.Summary result, histogram h, INumberConvertible<double> currency, double reference, double niveau1, double niveau2)
        {
            Chart.Series.Clear();
            var s = new Series(name) { ChartType = SeriesChartType.Column, Color = Color.SteelBlue, CustomProperties = "PointWidth=1" };
            double max = 0;
            foreach (var c in h.cluster)
            {
                // A class without a centre is placed midway between its limits: limits 100 and 300
                // give 200.
                double x = float.IsNaN(c.center) ? (c.lowerlimit + c.upperlimit) / 2.0 : c.center;
                s.Points.AddXY(x, InfToNan(c.frequence));
                // The largest frequency sets the height of every marker line, so the lines reach
                // the top of the tallest column.
                if (c.frequence > max) max = c.frequence;
            }
            Chart.Series.Add(s);
            AddLine(name + " MW", result.mw, max, Color.DarkGreen, currency);
            if (!double.IsNaN(reference)) AddLine(name + " Ref", reference, max, Color.Gray, currency);
            foreach (var n in new[] { niveau1, niveau2 })
                if (!double.IsNaN(n)) AddLine(name + " Q" + n, result.Quantilwert(result.ReverseNiveau ? 1 - n : n), max, Color.DarkRed, currency);
        }

        void AddLine(string name, double x, double height, Color color, INumberConvertible<double> currency)
        {
            // A mean or quantile that is NaN or infinite gets no line.
            if (double.IsNaN(x) || double.IsInfinity(x)) return;
            var l = new Series(name) { ChartType = SeriesChartType.Line, Color = color, BorderWidth = 2, IsVisibleInLegend = false };
            l.Points.AddXY(x, 0);
            l.Points.AddXY(x, height);
            l.Points[1].Label = currency != null ? currency.Format(x) : x.ToString("#,##0");
            Chart.Series.Add(l);
        }
    }
}
