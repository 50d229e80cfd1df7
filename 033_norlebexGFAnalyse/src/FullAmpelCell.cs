/*
 * Draws a table cell holding a three-lamp traffic light stacked vertically, with an optional text
 * to its right. Render measures the text, stores the cell size and widens the column, and Draw
 * paints at that stored size, so Draw relies on Render having run first.
 */
using System;
using System.Drawing;
using Evdavik.Elements.Table;
using Evdavik.Render;

namespace norlebex.GFAnalyse
{
	/// <summary>A full traffic light (red, yellow, green from top to bottom; the lit one coloured) followed by a text.</summary>
	public class FullAmpelCell : TableCell
	{
		/// <summary>
		/// D is the lamp diameter and Gap the spacing, so the lamp column needs 3 * 10 + 4 * 2 = 38
		/// pixels of height.
		/// </summary>
		const int D = 10, Gap = 2;
		readonly AmpelLight light;
		readonly string text;
		static readonly Font font = new Font("Arial", 9);

		public FullAmpelCell(AmpelLight light, string text) { this.light = light; this.text = text; }
		/// <summary>Light as a number: -1 none, 0 green, 1 yellow, 2 red (038 StrategieDimension.Ampel).</summary>
		public FullAmpelCell(int light, string text) : this((AmpelLight)light, text) { }

		public override Size Render(Graphics g, TableColumnWidth width)
		{
			var ts = string.IsNullOrEmpty(text) ? SizeF.Empty : g.MeasureString(text, font);
			// For a text measured at 40.2 by 14, the width is 10 + 4 + 41 = 55 and the height
			// max(38, 14) = 38; the lamps fix a minimum height.
			size = new Size(D + 2 * Gap + (int)Math.Ceiling(ts.Width), Math.Max(3 * D + 4 * Gap, (int)Math.Ceiling(ts.Height)));
			// The column width only grows, so the widest cell of the column decides it.
			width.realwidth = Math.Max(width.realwidth, size.Width);
			return size;
		}

		public override void Draw(Graphics g, Point pos)
		{
			if (brush != null) g.FillRectangle(brush, pos.X, pos.Y, size.Width, size.Height);
			// Red comes first and is drawn on top; only the lamp equal to light is coloured, so
			// light -1 lights none.
			AmpelLight[] order = { AmpelLight.red, AmpelLight.yellow, AmpelLight.green };
			Color[] colors = { Color.Red, Color.Gold, Color.LimeGreen };
			for (int i = 0; i < 3; i++)
			{
				// Lamp i starts at Gap + i * (D + Gap), so the tops lie at 2, 14 and 26.
				var r = new Rectangle(pos.X + Gap, pos.Y + Gap + i * (D + Gap), D, D);
				using (var b = new SolidBrush(order[i] == light ? colors[i] : Color.Gainsboro)) g.FillEllipse(b, r);
				g.DrawEllipse(Pens.DimGray, r);
			}
			// The text starts right of the lamp column, at X + 14.
			if (!string.IsNullOrEmpty(text)) g.DrawString(text, font, Brushes.Black, pos.X + D + 2 * Gap, pos.Y + Gap);
		}
	}
}
