/*
 * Draws a table cell containing a rotated arrow whose colour follows the rotation angle. The cell
 * always reports a 24x24 size and produces no HTML.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using Evdavik.Elements.Table;
using System.Windows.Forms;

namespace norlebex.uprofil
{
	public class TrendArrowCell : TableCell
	{
		/// <summary>
		/// Arrow pointing along +X, centred on the origin, 52 by 40 units wide; the 0.3 scale in
		/// Draw shrinks it to about 16 by 12 pixels.
		/// </summary>
		private static Point[] _arrowPolygon = new Point[] { new Point(-26, -8), new Point(4, -8), new Point(4, -20), new Point(26, 0), new Point(4, 20), new Point(4, 8), new Point(-26, 8) };
		readonly float angle;
		readonly Color basecolor;

		public TrendArrowCell(float angle) : base()
		{
			this.angle = angle;
			// Angles below -20 are dark green and above 20 dark red. Anything in between, for
			// example 10, is yellow.
			if (angle < -20)
				basecolor = Color.DarkGreen;
			else if (angle > 20)
				basecolor = Color.DarkRed;
			else
				basecolor = Color.Yellow;
		}

		public override void Draw(Graphics g, Point pos)
		{
			base.Draw(g, pos);
			GraphicsPath p = new GraphicsPath();
			p.AddPolygon(_arrowPolygon);
			using (LinearGradientBrush gb = new LinearGradientBrush(new Point(0 - this.size.Width, 0 - this.size.Height), new Point(this.size.Width, this.size.Height), ControlPaint.LightLight(basecolor), basecolor))
			{
				// Saving and restoring the graphics state keeps the translate, rotate and scale
				// from affecting later cells.
				GraphicsState state = g.Save();
				g.TranslateTransform(pos.X + (float)this.size.Width / 2f, pos.Y + (float)this.size.Height / 2f);
				// GDI+ rotates clockwise on screen for positive degrees, so a negative angle turns
				// the arrow upward.
				g.RotateTransform(this.angle);
				g.ScaleTransform(0.3f, 0.3f);
				g.FillPath(gb, p);
				g.DrawPath(Pens.Black, p);
				g.Restore(state);
			}
			p.Dispose();
		}

		public override string HtmlString(int width)
		{
			return string.Empty;
		}

		public override Size Render(Graphics g, TableColumnWidth width)
		{
			return new Size(24, 24);
		}
	}
}
