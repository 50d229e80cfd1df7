/*
 * Draws a table cell showing a gray horizontal scale of seven ticks with a black marker on it.
 * Draw first paints the background and any frame sides set on the cell. It then draws the scale
 * across the vertical middle, and finally an arrow from position frompoint to position topoint, or
 * a short vertical bar when the two are equal. The three values are fixed at construction.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Basics;
using Evdavik.BaseCtrl;
using Evdavik.Elements.Table;

namespace norlebex.StraPos
{
	public class ArrowCell : TableCell
	{
		private readonly int frompoint;
		private readonly int topoint;
		private readonly int weight;

		public ArrowCell(int frompoint, int topoint, int weight, string text = "")
			: base(text, false)
		{
			this.frompoint = frompoint;
			this.topoint = topoint;
			this.weight = weight;
		}

		public override void Draw(Graphics g, Point pos)
		{
			RectangleF rectangleF = new RectangleF(pos.X, pos.Y, size.Width, size.Height);
			if (base.brush == null)
			{
				throw new InvalidOperationException("No Default Brush in Table");
			}
			g.FillRectangle(base.brush, rectangleF.X, rectangleF.Y, rectangleF.Width, rectangleF.Height);
			if (TopFrame != null)
			{
				g.DrawLine(TopFrame, rectangleF.X, rectangleF.Y, rectangleF.Right, rectangleF.Y);
			}
			if (LeftFrame != null)
			{
				g.DrawLine(LeftFrame, rectangleF.X, rectangleF.Y, rectangleF.X, rectangleF.Bottom);
			}
			if (RightFrame != null)
			{
				g.DrawLine(RightFrame, rectangleF.Right, rectangleF.Y, rectangleF.Right, rectangleF.Bottom);
			}
			if (BottomFrame != null)
			{
				g.DrawLine(BottomFrame, rectangleF.X, rectangleF.Bottom, rectangleF.Right, rectangleF.Bottom);
			}
			// The width is split into 14 units and tick k sits at unit*(2k+1), so positions 0 to 6
			// land on the seven ticks. With a width of 140, unit is 10 and the ticks fall 10, 30,
			// … 130 pixels right of pos.X.
			float unit = (float)(base.width / 14.0);
			float tickX = unit + (float)pos.X;
			int step = 1;
			// Each of the six passes draws a two-unit segment and its left tick; the line after
			// the loop adds the seventh tick at the right end.
			do
			{
				g.DrawLine(Pens.LightGray, tickX, (float)pos.Y + (float)size.Height / 2f, tickX + 2f * unit, (float)pos.Y + (float)size.Height / 2f);
				g.DrawLine(Pens.LightGray, tickX, (float)pos.Y + (float)size.Height / 2f - 3f, tickX, (float)pos.Y + (float)size.Height / 2f + 3f);
				tickX += 2f * unit;
				step++;
			}
			while (step <= 6);
			g.DrawLine(Pens.LightGray, tickX, (float)pos.Y + (float)size.Height / 2f - 3f, tickX, (float)pos.Y + (float)size.Height / 2f + 3f);
			// A negative value at either end skips the marker and leaves only the scale.
			if (frompoint >= 0 & topoint >= 0)
			{
				// Integer arithmetic in this block is checked, so an index or weight big enough to
				// overflow throws OverflowException instead of wrapping.
				checked
				{
					if (frompoint != topoint)
					{
						// Pen width grows with weight: 0 gives 2 pixels and 2 gives 6. With unit
						// 10, frompoint 1 and topoint 4 draw from x+30 to x+90 with the arrowhead
						// on the right.
						using (AdjustableArrowCap customEndCap = new AdjustableArrowCap(2f, 2f))
						using (Pen pen = new Pen(Color.Black, (weight + 1) * 2)
						{
							CustomEndCap = customEndCap
						})
						{
							g.DrawLine(pen, (float)pos.X + unit * (float)(2 * frompoint + 1), (float)pos.Y + (float)size.Height / 2f, (float)pos.X + unit * (float)(2 * topoint + 1), (float)pos.Y + (float)size.Height / 2f);
						}
					}
					else
					{
						using (Pen markPen = new Pen(Color.Black, (weight + 1) * 2))
						{
							g.DrawLine(markPen, (float)pos.X + unit * (float)(2 * frompoint + 1), (float)pos.Y + (float)size.Height / 2f - 3f, (float)pos.X + unit * (float)(2 * topoint + 1), (float)pos.Y + (float)size.Height / 2f + 3f);
						}
					}
				}
			}
		}
	}
}
