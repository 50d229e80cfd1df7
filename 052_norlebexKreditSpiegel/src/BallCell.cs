/*
 * Draws a chart-coloured ball as a legend table cell. Render sets the cell size from the ball
 * diameter and paddings, and Draw then uses that size.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Render;

namespace norlebex.KreditSpiegel
{
	/// <summary>Legend cell: the ball of the chart row with the given color index (as WirkungsChart draws it).</summary>
	public class BallCell : TableCell
	{
		private readonly Ball m_ball;
		private const float Diameter = 12;

		public BallCell(int colorIndex)
		{
			// The index wraps around the palette, so index length + 2 takes the third colour.
			var c = RenderLineChart.colors[colorIndex % RenderLineChart.colors.Length].Color;
			m_ball = new Ball(ControlPaint.Light(c), c);
			LeftPadding = 4; RightPadding = 4;
		}

		public override void Draw(Graphics g, Point pos)
		{
			if (brush != null) g.FillRectangle(brush, pos.X, pos.Y, size.Width, size.Height);
			// The ball is centred vertically in the cell.
			m_ball.Draw(g, new RectangleF(pos.X + LeftPadding, pos.Y + (size.Height - Diameter) / 2f, Diameter, Diameter));
		}

		public override Size Render(Graphics g, TableColumnWidth width)
		{
			size = new Size((int)Math.Round(Diameter + LeftPadding + RightPadding), (int)Math.Round(Diameter + TopPadding + BottomPadding));
			// The column width only grows, so the widest cell of the column decides it.
			width.realwidth = Math.Max(width.realwidth, size.Width);
			return size;
		}
	}
}
