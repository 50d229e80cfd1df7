/*
 * Draws the first data row as vertical bars, one equal-width slot per point, each filled with a
 * brush built from the colors stops. The constructors make the Y axis include zero so bars can
 * start at the zero line. ScaleXAxis sets the X range to the point count and clears the ticks.
 */
namespace Evdavik.Elements.Chart
{
	using System;
	using System.Drawing;
	using System.Drawing.Drawing2D;

	public class BarChart : ChartDef
	{
		public BlendPosition[] colors { get; set; } = new BlendPosition[] { new BlendPosition(Color.Blue, 0) , new BlendPosition(Color.DarkBlue, 1) };

		public BarChart() => YAxis.includezero = true;
		public BarChart(TitelDef titel, XAxisDef XAxis, YAxisDef YAxis, System.Drawing.Color chartbackground) : base(titel, XAxis, YAxis, chartbackground) => this.YAxis.includezero = true;

        protected virtual Brush BarBrush(double value, RectangleF r) => BlendBrush(colors, r, LinearGradientMode.Vertical);

        /// <summary>
        /// One stop gives a solid brush, two give a gradient from the first colour to the second,
        /// and more are loaded as a ColorBlend, whose positions GDI+ expects to run from 0 to 1.
        /// </summary>
        protected static Brush BlendBrush(BlendPosition[] colors, RectangleF r, LinearGradientMode mode)
        {
            if (colors.Length == 1)
                return new SolidBrush(colors[0].Color);

            var brush = new LinearGradientBrush(r, colors[0].Color, colors[1].Color, mode) { GammaCorrection = true };
            if (colors.Length > 2)
            {
                ColorBlend b = new ColorBlend(colors.Length) { Colors = new Color[colors.Length], Positions = new float[colors.Length] };
                for (int i = 0; i < colors.Length; i++)
                {
                    b.Colors[i] = colors[i].Color;
                    b.Positions[i] = colors[i].Position;
                }
                brush.InterpolationColors = b;
            }
            return brush;
        }


        protected override void DrawChart(Graphics g)
		{
            DrawChartBackground(g);
            HorzGrid(g);
            VertGrid(g);
			if (RowCount > 0 && (this[0].Length > 0))
			{
				// Rectangle spanning the whole Y range; every bar's brush is built on it, so the
				// gradient runs over the full range rather than over each bar.
				RectangleF re = new RectangleF(chartrect.Left, chartrect.Top + YAxis.ScaleValue(YAxis.maxvalue), chartrect.Width, YAxis.ScaleValue(YAxis.minvalue) - YAxis.ScaleValue(YAxis.maxvalue));
				if (re.IsEmpty)
					re = chartrect;
				// Example: an X axis width of 400, topgap 0 and 8 points give 50-pixel slots,
				// 5-pixel gaps on each side, and 40-pixel bars.
				float width = (this.XAxis.width - this.XAxis.topgap) / this[0].Length;
				re.Width = width;
                float barwidth = width / 10;
                float left = chartrect.Left;
                for (int ptidx = 0; ptidx < this[0].Length; ptidx++)
                {
                    PointF p1 = this[0][ptidx];
                    var barbrush = BarBrush(p1.Y, re);
                    // The top is the scaled larger of 0 and the value, the bottom the smaller.
                    // Positive bars therefore rise from zero and negative ones hang below it. A
                    // value of 0 gives an empty rectangle, which is skipped.
                    RectangleF r = RectangleF.FromLTRB(left + barwidth, chartrect.Top + YAxis.ScaleValue(Math.Max(0, p1.Y)),
                        left + width - barwidth, chartrect.Top + YAxis.ScaleValue(Math.Min(0,p1.Y)));
					if (!r.IsEmpty) g.FillRectangle(barbrush, r);
					barbrush.Dispose();
					left += width;
				}
			}
		}

		/// <summary>
		/// Without a fixed scale, the range becomes 0..point count with no end gap; tick spacing is
		/// cleared in every case.
		/// </summary>
		public override void ScaleXAxis()
		{
			if (!XAxis.fixedscale)
			{
				(this.XAxis.maxvalue) = this[0].Length;
				(this.XAxis.minvalue) = 0;
				this.XAxis.topgap = 0;
			}
			XAxis.majortick = 0;
			XAxis.minortick = 0;
		}
	}

	public class BlendPosition
	{
		public Color Color { get; }
		public float Position { get; }
		public BlendPosition(Color Color, float Position)
		{
			this.Color = Color;
			this.Position = Position;
		}
	}
}
