/*
 * Draws a simulated time series as a mean line with up to two shaded quantile bands on a chart
 * labelled by year. Axis styles the chart area. CreateSeries adds the band and mean series and
 * stores the band levels along with one x value per year. UpdateData then clears the points and
 * refills them from the per-period summary results. CreateSeries must run before UpdateData, since
 * UpdateData relies on the stored x values, the band levels and the series names CreateSeries
 * created.
 */
using System.Windows.Forms.DataVisualization.Charting;
using System;
using System.Drawing;
using Evdavik.Numerics;
using Evdavik.DropZone;

namespace Evdavik.TimeSeries
{
    public class RangeChartFormatter
    {
        /// <summary>
        /// One OLE Automation date per simulated year, filled by CreateSeries and indexed by period
        /// in UpdateData.
        /// </summary>
        private double[] xvalues;
        /// <summary>
        /// Band levels kept from CreateSeries; NaN means that band was not added and is skipped in
        /// UpdateData.
        /// </summary>
        private double m_primary;
        private double m_secondary;


        public RangeChartFormatter()
        {      
        }

        public void Axis(ChartArea area)
        {
            // Gitterlinien der x-Achse auf grau stellen
            Axis axisx = area.AxisX;
            axisx.MajorGrid.LineColor = Color.LightGray;

            // NaN bounds leave the x-axis range to automatic scaling.
            axisx.Minimum = Double.NaN;
            axisx.Maximum = Double.NaN;
            axisx.IsMarginVisible = false;
            axisx.LabelStyle.Interval = 1;
            axisx.LabelStyle.IntervalType = DateTimeIntervalType.Years;

            axisx.LabelStyle.IsEndLabelVisible = true;
            axisx.LabelStyle.IntervalOffset = 0;
            axisx.LabelStyle.IntervalOffsetType = DateTimeIntervalType.Years;
            // Labels show only the year, matching the yearly x values.
            axisx.LabelStyle.Format = "yyyy";

            axisx.IsMarksNextToAxis = false;
            axisx.Interval = 1;
            axisx.IntervalType = DateTimeIntervalType.Years;

            axisx.IntervalAutoMode = IntervalAutoMode.FixedCount;
            axisx.IsLabelAutoFit = true;
            axisx.IntervalOffset = 0;
            axisx.IntervalOffsetType = DateTimeIntervalType.Years;

            Axis axisy = area.AxisY;
            axisy.MajorGrid.LineColor = Color.LightGray;
            axisy.MajorGrid.Enabled = true;
            axisy.LabelStyle.Format = "#,##0";
            
            axisy.Crossing = 0.0;
        }

        public void CreateSeries(Chart Chart, int jahre, Color color, bool Smooth, double primary, double secondary, DateTime startdate)
        {
            Series maxminPoints = new Series("MW");
            maxminPoints.ChartType = Smooth ? SeriesChartType.Spline : SeriesChartType.Line;

            m_primary = primary;
            m_secondary = secondary;

            Series series1 = new Series("Secondary");
            series1.ChartType = Smooth ? SeriesChartType.SplineRange : SeriesChartType.Range;
            Series series3 = new Series("Primary");
            series3.ChartType = Smooth ? SeriesChartType.SplineRange : SeriesChartType.Range;
            // The border is drawn at alpha 128 and the fills at alpha 100, so where the primary
            // band overlaps the secondary band the shading looks darker.
            Color bordercolor = Color.FromArgb(128, color);

            series1.BorderColor = Color.Transparent;
            series3.BorderColor = bordercolor;
            series1.IsVisibleInLegend = false;
            series3.IsVisibleInLegend = false;

            series1.Color = Color.FromArgb(100, color);
            series3.Color = Color.FromArgb(100, color);

            maxminPoints.Color = color;

            // A NaN level omits the band series entirely, which is why UpdateData looks the bands
            // up with FindByName and checks for null.
            if (!double.IsNaN(secondary))
            {
                Chart.Series.Add(series1);
            }

            if (!double.IsNaN(primary))
            {
                Chart.Series.Add(series3);
            }

            // The mean series is added after the bands, so it is drawn over them.
            Chart.Series.Add(maxminPoints);

            xvalues = new double[jahre];
            for (int i = 0; i < jahre; i++)
            {
                // Example: with jahre 3, the x values are startdate, startdate plus one year, and
                // startdate plus two years.
                xvalues[i] = startdate.ToOADate();
                startdate = startdate.AddYears(1);
            }
        }

        /// <summary>
        /// Rejects NaN, infinities and values whose magnitude reaches 7.922816251426434E+28 or
        /// more; such values get no point.
        /// </summary>
        private static bool IsValid(double x)
        {
            return !DoubleExtension.IsNaNOrInfinity(x) && x > -7.922816251426434E+28 && x < 7.922816251426434E+28;
        }


        public void UpdateData(Chart Chart, Risikofaktor.RFTempResults sim)
        {
            Series maxminPoints = Chart.Series["MW"];
            Series series3 = Chart.Series.FindByName("Primary");
            Series series1 = Chart.Series.FindByName("Secondary");

            // Old points are cleared first, so repeated calls replace the data rather than append
            // to it.
            maxminPoints.Points.Clear();
            if (series3 != null) series3.Points.Clear();
            if (series1 != null) series1.Points.Clear();

            // Period i is placed at xvalues[i], so FormRFProcess.T must not exceed the jahre
            // passed to CreateSeries.
            for (int i = 0; i < FormRFProcess.T; i++)
            {
                Evdavik.Sim.Result info = sim["X", i];
                Summary sum = (Summary)info;
                // Periods with no summary get no point in any series.
                if (sum != null)
                {
                    // An invalid mean also suppresses both band points for that period.
                    if (IsValid(sum.mw))
                    {

                        maxminPoints.Points.Add(new DataPoint(xvalues[i], sum.mw));

                        if (!double.IsNaN(m_secondary))
                        {
                            // Example: a level of 0.9 reads the 0.1 and 0.9 quantiles. Min and Max
                            // put them in low-high order, so a level of 0.1 gives the same band.
                            double w1 = sum.Quantilwert(1.0 - m_secondary); 
                            double w2 = sum.Quantilwert(m_secondary);
                            if (IsValid(w1) && IsValid(w2))
                            {
                                series1.Points.AddXY(xvalues[i], Math.Min(w1, w2), Math.Max(w1, w2));
                            }
                        }

                        if (!double.IsNaN(m_primary))
                        {
                            double p1 = sum.Quantilwert(1.0 - m_primary);
                            double p2 = sum.Quantilwert(m_primary);
                            // A band point is added only when both of its quantiles are valid.
                            if (IsValid(p1) && IsValid(p2))
                            {
                                series3.Points.AddXY(xvalues[i], Math.Min(p1, p2), Math.Max(p1, p2));
                             }
                        }
                    }
                }
            }

            // Rescales the axes to fit the refilled points.
            Chart.ChartAreas[0].RecalculateAxesScale();
        }
    }
}
