/*
 * Draws a small shaded ball: a radial gradient from color1 near the upper left to color2 at the
 * rim, then an outline.
 */
namespace Evdavik.Elements.Chart
{
	using System.Drawing;
	using System.Drawing.Drawing2D;

	public class Ball
	{
		public System.Drawing.Color color1 { get; set; }
		public System.Drawing.Color color2 { get; set; }
        public float radius { get; set; }

        public Ball(System.Drawing.Color color1, System.Drawing.Color color2)
        {
            radius = 2f;
            this.color1 = color1;
            this.color2 = color2;
        }

        public virtual void Draw(Graphics g, RectangleF r)
		{
			if (r.IsValid())
			{
				GraphicsPath path = new GraphicsPath();
				path.AddEllipse(r);
				// The gradient centre sits a third of the way in from the top-left corner, which
				// gives an off-centre highlight.
				PathGradientBrush p = new PathGradientBrush(path) { CenterPoint = new PointF(r.Left + r.Width / 3, r.Top + r.Height / 3), CenterColor = color1, SurroundColors = new Color[] { color2 } };
				
				g.FillEllipse(p, r);
				p.Dispose();
				path.Dispose();
				
				// Colour names are compared, so only a colour whose name matches White's gets a
				// black outline; every other colour is outlined in color2.
				if (color2.Name != Color.White.Name)
				{
					using (Pen pen = new Pen(color2))
						g.DrawEllipse(pen, r);
				}
				else
                    g.DrawEllipse(Pens.Black, r);
			}
        }
        /// <summary>
        /// Centres a square with side 2*radius on pt; with the default radius of 2 this is a 4 by 4
        /// box.
        /// </summary>
        public void Draw(Graphics g, PointF pt)
        {
			if (pt.IsValid())
				Draw(g, new RectangleF(pt.X - radius, pt.Y - radius, 2 * radius, 2 * radius));
        }

    }
}
