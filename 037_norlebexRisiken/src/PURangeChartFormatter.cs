/*
 * Sets up a chart with a yearly date axis and draws a shaded band plus a line from one summary per
 * period. Axis shows one label per year on the x-axis, written as a four-digit year, and puts
 * light grid lines and one-decimal labels on the y-axis. CreateSeries builds a line series and a
 * range series. It adds the range series to the chart only when primary passes
 * DoubleExtension.IsNumber. It then gives both series one point per array entry, placed at that
 * period's date.
 */
using System;
using System.Windows.Forms.DataVisualization.Charting;
using System.Drawing;

using Evdavik.Aggr.Charts;
// using Evdavik.Aggr.ConnectUtils;
// using Evdavik.Aggr.StructureInfos;

using Evdavik.Formatting;

using Evdavik.Numerics;

namespace norlebex.Risiken
{
    public class PURangeChartFormatter : ChartFormatter
	{
		public PURangeChartFormatter(IFormatProvider provider) : base(provider) {}

		public PURangeChartFormatter(Chart chart, IFormatProvider provider) : base(chart, provider) {}

		public override void Axis(ChartArea area)
		{
			Axis x = area.AxisX;
			x.MajorGrid.LineColor = Color.LightGray;

			// NaN bounds let the chart take the x-axis range from the data points instead of fixed
			// limits.
			x.Minimum = Double.NaN;
			x.Maximum = Double.NaN;
			x.IsMarginVisible = false;
			x.LabelStyle.Interval = 1;
			x.LabelStyle.IntervalType = DateTimeIntervalType.Years;
			x.LabelStyle.IsEndLabelVisible = true;
			x.LabelStyle.IntervalOffset = 0;
			x.LabelStyle.IntervalOffsetType = DateTimeIntervalType.Years;

			x.LabelStyle.Format = "yyyy";
			x.IsMarksNextToAxis = false;
			x.Interval = 1;
			x.IntervalType = DateTimeIntervalType.Years;
			x.IntervalAutoMode = IntervalAutoMode.FixedCount;
			x.IsLabelAutoFit = true;
			x.IntervalOffset = 0;
			x.IntervalOffsetType = DateTimeIntervalType.Years;


			Axis y = area.AxisY;
			y.MajorGrid.LineColor = Color.LightGray;
			y.MajorGrid.Enabled = true;
			y.LabelStyle.Format = "#,##0.0";
			// Crossing = 0 draws the x-axis where y is zero rather than at the bottom of the plot.
			y.Crossing = 0;
		}
        /// <summary>
        /// One entry per period: qlower and qupper become the two y values of the band and mw the
        /// value of the line.
        /// </summary>
        internal struct Summary
        {
            public double mw;
            public double qupper;
            public double qlower;
        }

        internal void CreateSeries(IPeriodLabel label, Summary[] jahre, double primary, Color color, bool Smooth)
        {
            Series s_mw = new Series(" MW ")
            {
                ChartType = Smooth ? SeriesChartType.Spline : SeriesChartType.Line,
            };

            // The band is drawn in the line's colour at alpha 100, with a border at alpha 128, so
            // the line still shows through it.
            Series s_primary = new Series(" Primary ")
            {
                ChartType = Smooth ? SeriesChartType.SplineRange : SeriesChartType.Range,
                BorderColor = Color.FromArgb(128, color),
                IsVisibleInLegend = false,
                Color = Color.FromArgb(100, color)
            };

            s_mw.Color = color;

            // primary only decides whether the band is shown; its value is used nowhere else.
            if (DoubleExtension.IsNumber(primary))
                Chart.Series.Add(s_primary);
            Chart.Series.Add(s_mw);

            for (int i = 0; i < jahre.Length; i++)
            {
                // Point i sits at period i's date as an OLE Automation date, which matches the
                // year intervals set in Axis.
                double left = label.Date(i).ToOADate();
                Summary s = jahre[i];

                s_mw.Points.AddXY(left, InfToNan(s.mw));
                // A range point takes its low and high y values in that order, so qlower must come
                // before qupper.
                s_primary.Points.AddXY(left, InfToNan(s.qlower), InfToNan(s.qupper));
            } 
        }
	}
}
