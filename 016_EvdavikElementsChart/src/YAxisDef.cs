/*
 * Vertical axis: draws the title turned to read upwards, plus the axis line, major ticks and tick
 * labels at its right edge. It maps values to y positions so that larger values sit higher up.
 * render measures the title and labels to set the size of the area.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Evdavik.Elements.Chart
{
	public class YAxisDef : AxisDef
	{
		public YAxisDef()
		{
			size = new SizeF(40, 120);
			Overlap.Right = (int)Math.Round(Math.Max(Math.Ceiling(AxisDef.majortickwidth/2.0), AxisDef.ArrowHeight));
			Titel.Text = "Y";
		}

		/// <summary>Full constructor used by designer serialization (AxisDefConverter), as for XAxisDef.</summary>
		public YAxisDef(float minvalue, float maxvalue, float majortick, float minortick, float gridtick,
			bool witharrow, bool fixedscale, bool blockscale, bool showgrid, bool showmajortick, bool showminortick, bool includezero,
			Evdavik.Formatting.INumberFormat<double> numberformat, TitelDef titel)
			: base(minvalue, maxvalue, majortick, minortick, gridtick, witharrow, fixedscale, blockscale, showgrid, showmajortick, showminortick, includezero, numberformat, titel)
		{
			size = new SizeF(40, 120);
			Overlap.Right = (int)Math.Round(Math.Max(Math.Ceiling(AxisDef.majortickwidth/2.0), AxisDef.ArrowHeight));
		}

		protected override void Draw(Graphics g)
		{
			GraphicsState gs = g.Save();
			// Moving the origin to the bottom and turning -90 degrees makes the title run from
			// bottom to top, centred along the height; the saved state is restored before anything
			// else is drawn.
			g.TranslateTransform(0, height);
			g.RotateTransform(-90);
            float offset_center = (height - Titel.size.Width) / 2;
			Titel.Location = new PointF(offset_center, 0);
			Titel.Paint(g);
			g.Restore(gs);
			// With an empty range there is nothing to scale, so ticks and labels are skipped.
			if (maxvalue != minvalue)
			{
				DrawTicks(g);
				DrawLabels(g);
			}
			// The line runs from bottom to top, so LinePen's arrow cap points upward.
			g.DrawLine(LinePen(), width + m_axisposition, height, width + m_axisposition, 0);
		}

		protected virtual void DrawLabels(Graphics g)
		{
			foreach (KeyValuePair<double, string> kvp in ticklabels)
			{
				SizeF size = g.MeasureString(kvp.Value, tickfont);
				// Each label ends half a tick left of the axis line and is vertically centred on
				// its value.
				g.DrawString(kvp.Value, tickfont, Brushes.Black, width + m_axisposition - (AxisDef.majortickwidth / 2) - size.Width, ScaleValue((float)kvp.Key) - size.Height / 2);
			}
		}

		protected virtual void DrawTicks(Graphics g)
		{
			// Only major ticks are drawn, starting one step past minvalue as on the X axis.
			if (ShowMajorTick & majortick > 0)
			{
				float v = minvalue;
				do
				{
					v += majortick;
					if (v <= maxvalue)
						g.DrawLine(Pens.Black, width + m_axisposition - AxisDef.majortickwidth / 2, ScaleValue(v), width + m_axisposition + AxisDef.majortickwidth / 2, ScaleValue(v));
				} while (v < maxvalue);
			}
		}

		public override void render(Graphics g, float forcedwidth)
		{
			Titel.render(g, forcedwidth, true);
			
			float labelwidth = 0;
			float labelheight = 0;
			if (ticklabels != null)
			{
				foreach (KeyValuePair<double, string> kvp in ticklabels)
				{
					SizeF size = g.MeasureString(kvp.Value, tickfont);
					labelwidth = Math.Max(labelwidth, size.Width);
					labelheight += size.Height;
				}
			}
			// The width is the turned title's height plus the widest label plus half a tick. The
			// height is the largest of the summed label heights, forcedwidth and the title width.
			size = new SizeF((float)(Titel.height + labelwidth + AxisDef.majortickwidth / 2.0), Math.Max(labelheight, Math.Max(forcedwidth, Titel.width)));
		}

		public float ScaleValue(float value)
		{
            // The mapping is inverted: minvalue goes to height and maxvalue to topgap. For
            // example, height 120, topgap 20 and range 0..100 put 50 at 70. An empty range maps
            // every value to the bottom.
            if (minvalue != maxvalue)
                return height - ((value - minvalue) * (height - topgap) / (maxvalue - minvalue));
			else
                return height;
		}
	}
}
