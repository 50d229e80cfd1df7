/*
 * Draws a line chart whose plot background is split into green, yellow and red horizontal bands at
 * two threshold values, and whose Y axis is scaled to round numbers that take in both thresholds
 * and the data at index 0. DrawChartBackground reads the thresholds through YAxis.ScaleValue, so
 * it relies on the axis range that ScaleYAxis has set.
 */
using System;
using System.Linq;
using Evdavik.Elements.Chart;
using Evdavik.Formatting;
using System.Drawing;

namespace norlebex.Risiken.Forms {
	// ReSharper disable once InconsistentNaming
	public class MesswerteChart : LineChart {
		/// <summary>
		/// Both thresholds start as NaN in each constructor and stay so until the properties are
		/// set, which ScaleYAxis treats as not given.
		/// </summary>
		private float m_yellow;
		private float m_red;

		public float YellowGreen {
			get => this.m_yellow;
			set => this.m_yellow = value;
		}

		public float RedYellow {
			get => this.m_red;
			set => this.m_red = value;
		}
		public MesswerteChart() : base() {
			this.m_yellow = float.NaN;
			this.m_red = float.NaN;
		}
		public MesswerteChart(TitelDef titel, XAxisDef XAxis, YAxisDef YAxis, Color chartbackground) : base(titel, XAxis, YAxis, chartbackground) {
			this.m_yellow = float.NaN;
			this.m_red = float.NaN;
		}

		protected override void DrawChartBackground(Graphics g) {
			base.DrawChartBackground(g);

			using (Brush b = new SolidBrush(Color.FromArgb(142, 220, 148)))
			using (Brush c = new SolidBrush(Color.FromArgb(255, 255, 125)))
			using (Brush d = new SolidBrush(Color.FromArgb(246, 110, 96))) {
				RectangleF block;
				// When the yellow threshold is below the red one, green fills from minvalue up to
				// yellow, yellow fills between the two thresholds, and red fills from red to the
				// top; otherwise the same three bands are drawn in mirrored order. Each band is
				// clipped to chartrect and skipped when the clip is empty.
				if (m_yellow < m_red) {
					block = RectangleF.Intersect(chartrect, new RectangleF(chartrect.X, chartrect.Y + YAxis.ScaleValue(m_yellow), chartrect.Width, YAxis.ScaleValue(YAxis.minvalue) - YAxis.ScaleValue(m_yellow)));
					if (!block.IsEmpty) g.FillRectangle(b, block);
					block = RectangleF.Intersect(chartrect, new RectangleF(chartrect.X, chartrect.Y + YAxis.ScaleValue(m_red), chartrect.Width, YAxis.ScaleValue(m_yellow) - YAxis.ScaleValue(m_red)));
					if (!block.IsEmpty) g.FillRectangle(c, block);
					block = RectangleF.Intersect(chartrect, new RectangleF(chartrect.X, chartrect.Y, chartrect.Width, YAxis.ScaleValue(m_red)));
					if (!block.IsEmpty) g.FillRectangle(d, block);
				} else {
					block = RectangleF.Intersect(chartrect, new RectangleF(chartrect.X, chartrect.Y + YAxis.ScaleValue(m_red), chartrect.Width, YAxis.ScaleValue(YAxis.minvalue) - YAxis.ScaleValue(m_red)));
					if (!block.IsEmpty) g.FillRectangle(d, block);
					block = RectangleF.Intersect(chartrect, new RectangleF(chartrect.X, chartrect.Y + YAxis.ScaleValue(m_yellow), chartrect.Width, YAxis.ScaleValue(m_red) - YAxis.ScaleValue(m_yellow)));
					if (!block.IsEmpty) g.FillRectangle(c, block);
					block = RectangleF.Intersect(chartrect, new RectangleF(chartrect.X, chartrect.Y, chartrect.Width, YAxis.ScaleValue(m_yellow)));
					if (!block.IsEmpty) g.FillRectangle(b, block);
				}
			}
		}

		public override void ScaleYAxis() {
			//scale to round values
			float yellow = float.MinValue;
			if (!float.IsNaN(m_red))
				yellow = m_red * 1.5f;
			if (!float.IsNaN(m_yellow))
				yellow = Math.Max(yellow, m_yellow * 1.5f);
			if (!float.IsNaN(this[0].MaxY))
				yellow = Math.Max(yellow, this[0].MaxY);

			float bottom = this[0].MinY;
			if (float.IsNaN(bottom))
				bottom = 0f;
			// The bottom is never above zero, so the axis always includes 0.
			bottom = Math.Min(0f, bottom);
			if (yellow == float.MinValue)
				yellow = bottom;

			YAxis.ticklabels.Clear();
			// With no thresholds and no data, top equals bottom, so the axis collapses to one
			// point with no ticks.
			if (yellow == bottom) {
				YAxis.minvalue = bottom;
				YAxis.maxvalue = bottom;
				YAxis.majortick = 0f;
				return;
			}

			INumberFormat<double> format = null;
			int steps;

			AxisDef.ComputeSteps(bottom, yellow, out double majortick, out steps, ref format);

			// Both ends are rounded outward to multiples of majortick, e.g. top 15 with majortick
			// 4 gives maxvalue 16.
			YAxis.maxvalue = (float)(Math.Ceiling(yellow / majortick) * majortick);
			YAxis.minvalue = (float)(Math.Floor(bottom / majortick) * majortick);

			YAxis.majortick = (float)majortick;

			double tick = Math.Floor(bottom / majortick) * majortick;

			// Writes steps+1 labels, starting at the rounded-down bottom.
			for (int i = 0; i <= steps; i++) {
				var val = tick + i * majortick;
				YAxis.ticklabels.Add(val, YAxis.numberformat.Format(val, false));
			}
		}
	}
}
