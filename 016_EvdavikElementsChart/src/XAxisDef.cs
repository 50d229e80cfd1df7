/*
 * Horizontal axis: lays out and draws the axis line, major and minor ticks, tick labels and title,
 * and maps values to x positions. render measures labels and title, sets the area size and places
 * the title. Draw then paints using the label height stored by that pass. One subclass draws
 * labels in equal boxed slots regardless of their values; the other rotates each label around its
 * tick.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using Evdavik.Formatting;

namespace Evdavik.Elements.Chart
{
	public class XAxisDef : AxisDef
	{
		protected int labelheight;

		public XAxisDef()
		{
			size = new SizeF(160, 40);
			// The top overlap is max(ceil(6/2), 6) = 6, which leaves room for the arrow and the
			// upper half of the ticks.
			Overlap.Top = (int)Math.Round(Math.Max(Math.Ceiling(AxisDef.majortickwidth/2.0), AxisDef.ArrowHeight));
			Titel.Text = "X";
			Titel.Padding.Top = 5;
			Titel.Padding.Bottom = 3;
		}

		public XAxisDef(float minvalue, float maxvalue, float majortick, float minortick, float gridtick,
			bool witharrow, bool fixedscale, bool blockscale, bool showgrid, bool showmajortick, bool showminortick, bool includezero,
			INumberFormat<double> numberformat, TitelDef titel)
			: base(minvalue, maxvalue, majortick, minortick, gridtick, witharrow, fixedscale, blockscale, showgrid, showmajortick, showminortick, includezero, numberformat, titel)
		{
			size = new SizeF(160, 40);
			Overlap.Top = (int)Math.Round(Math.Max(Math.Ceiling(AxisDef.majortickwidth/2.0), AxisDef.ArrowHeight));
			Titel.Padding.Top = 5;
			Titel.Padding.Bottom = 3;
		}


		protected override void Draw(Graphics g)
		{
			Titel.Paint(g);
			DrawLabels(g);
			g.DrawLine(LinePen(), 0, m_axisposition, width, m_axisposition);
			DrawTicks(g);
		}

		public virtual void DrawLabels(Graphics g)
		{
			if (ticklabels != null)
			{
				using (StringFormat sf = new StringFormat() { Alignment = StringAlignment.Center })
				foreach (KeyValuePair<double, string> kvp in ticklabels)
				{
					if (!String.IsNullOrEmpty(kvp.Value))
					{
						float xpos = ScaleValue((float)kvp.Key);
						SizeF size = g.MeasureString(kvp.Value, tickfont);
						// A 400-wide box centred on the tick, with centred text, keeps each label
						// centred on its position; the box starts below the lower half of a major
						// tick.
						RectangleF r = new RectangleF(xpos - 200, AxisDef.majortickwidth/2, 400, labelheight);
						g.DrawString(kvp.Value, tickfont, Brushes.Black, r, sf);
					}
				}
			}
		}

		protected virtual void DrawTicks(Graphics g)
		{
			// Ticks start one step past minvalue, so none is drawn at the minimum itself; for
			// example, range 0..10 with step 2 draws at 2, 4, 6, 8 and 10. Minor ticks are 4
			// pixels long, one pixel shorter at each end than the 6-pixel major ticks.
			if (minortick > 0 & ShowMinorTick)
			{
				float v = minvalue;
				do
				{
					v += minortick;
					if (v <= maxvalue)
					{
						float xpos = ScaleValue(v);

						g.DrawLine(Pens.Black, xpos, m_axisposition - AxisDef.majortickwidth / 2 + 1, xpos, m_axisposition + AxisDef.majortickwidth / 2 - 1);
					}
				} while (v < maxvalue);
			}
			if (majortick > 0 & ShowMajorTick)
			{
				float v = minvalue;
				do
				{
					v += majortick;
					if (v <= maxvalue)
					{
						float xpos = ScaleValue(v);

						g.DrawLine(Pens.Black, xpos, m_axisposition - AxisDef.majortickwidth / 2, xpos, m_axisposition + AxisDef.majortickwidth / 2);
					}
				} while (v < maxvalue);
			}
		}

		public override void render(Graphics g, float forcedwidth)
		{
			Titel.render(g, forcedwidth, false);
			Overlap.Top = (int)Math.Round(Math.Max(Math.Ceiling(AxisDef.majortickwidth / 2.0), AxisDef.ArrowHeight));
			RenderLabels(g, (int)Math.Round(forcedwidth));
			// The height is half a major tick plus the label height plus the title height; the
			// title is then placed just below the labels.
			size = new SizeF(forcedwidth, AxisDef.majortickwidth / 2 + labelheight + Titel.height);
			Titel.Location = new System.Drawing.PointF(0, labelheight);
		}

		public virtual int RenderLabels(Graphics g, int length)
		{
			labelheight = 0;
			// The label height becomes the tallest measured label text, rounded to whole pixels.
			if (ticklabels?.Count > 0)
			{
				foreach (KeyValuePair<double, string> kvp in ticklabels)
					labelheight = (int)Math.Round(Math.Max(g.MeasureString(kvp.Value, tickfont).Height, labelheight));
			}
			return labelheight;
		}

		public float ScaleValue(float value)
		{
			// Maps minvalue to 0 and maxvalue to width minus topgap; for example, 0..10 on width
			// 200 with topgap 20 puts 5 at 90. A zero range maps every value to 0.
			float interval = maxvalue - minvalue;
			if (interval == 0)
				return 0;
			return ((value - minvalue) * (width - topgap) / (interval));
		}
	}

	public class XAxisDefBlockLabels : XAxisDef
	{
		public XAxisDefBlockLabels()
		{
			witharrow = false;
		}

		/// <summary>
		/// Labels fill equal slots of the usable width in enumeration order, and their values are
		/// ignored; for example, width 300, no gap and 3 labels give 100-pixel boxes.
		/// </summary>
		public override void DrawLabels(Graphics g)
		{
			if (ticklabels?.Count > 0)
			{
				int width = (int)Math.Round((double)(this.width - topgap) / ticklabels.Count);
				RectangleF r = new RectangleF(0, 0, width, labelheight);
				using (StringFormat sf = new StringFormat() { Alignment = StringAlignment.Center })
				foreach (KeyValuePair<double, string> kvp in ticklabels)
				{
					g.DrawRectangle(Pens.Black, r.X, r.Y, r.Width, r.Height);
					g.DrawString(kvp.Value, tickfont, Brushes.Black, r, sf);
					r.Offset(width, 0);
				}
			}
		}

		public override int RenderLabels(Graphics g, int length)
		{
			labelheight = 0;
			if (ticklabels != null && ticklabels.Count > 0)
			{
				// Each label is measured wrapped to its slot width with unbounded height; checked
				// makes an int overflow in the subtraction throw.
				int width = (int)Math.Round((checked(length - topgap) / (double)ticklabels.Count));
				SizeF constraint = new SizeF(width, 2147483647);
				labelheight = 0;
				using (StringFormat sf = new StringFormat() { Alignment = StringAlignment.Center })
				foreach (KeyValuePair<double, string> kvp in ticklabels)
					labelheight = (int)Math.Round(Math.Max(labelheight, g.MeasureString(kvp.Value, tickfont, constraint, sf).Height));
			}
			return labelheight;
		}
	}

	public class XAxisDefVertLabels : XAxisDef
	{
		public XAxisDefVertLabels()
		{
			witharrow = false;
		}

		public float angle { get; set; }

		/// <summary>
		/// Each label is rotated by angle degrees about a point 3 pixels below its tick, and far
		/// alignment makes the text end at that point. Labels at negative positions are drawn in
		/// red.
		/// </summary>
		public override void DrawLabels(Graphics g)
		{
			using (StringFormat sf = new StringFormat() { Alignment = StringAlignment.Far, LineAlignment = StringAlignment.Center })
			foreach (KeyValuePair<double, string> kvp in ticklabels)
			{
				GraphicsState state = g.Save();
				Brush textbrush = kvp.Key < 0 ? Brushes.Red : Brushes.Black;
				g.TranslateTransform(ScaleValue((float)kvp.Key), 3);
				g.RotateTransform(angle);
				g.DrawString(kvp.Value, tickfont, textbrush, new RectangleF(-200, -50, 200, 100), sf);
				g.Restore(state);
			}
		}

		public override int RenderLabels(Graphics g, int length)
		{
			labelheight = 0;
			foreach (KeyValuePair<double, string> kvp in ticklabels)
			{
				SizeF size = g.MeasureString(kvp.Value, tickfont);
				// The vertical extent of rotated text is -w·sin(angle) + h·cos(angle), in degrees.
				// At -90 this is w + 0, the label's width. When Math.Sin of the raw angle is 0, as
				// at angle 0, the plain height is used.
				float width = (float)(-size.Width * Math.Sin(angle * Math.PI / 180));
                float height;
                height = Math.Sin(angle) == 0 ? size.Height : (float)(size.Height * Math.Cos(angle * Math.PI / 180));
                labelheight = (int)Math.Round(Math.Max(labelheight, width + height));
			}
			return labelheight;
		}
	}
}
