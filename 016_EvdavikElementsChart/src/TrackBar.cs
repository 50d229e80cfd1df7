/*
 * Paints a shaded ellipse filling the given rectangle, fading from color1 near its upper left
 * toward color2 at the rim, and outlines it in color2.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Evdavik.Elements.Chart
{
    public class TrackBar : Ball
    {
        public TrackBar(Color color1,Color color2) : base(color1, color2) { }

        public override void Draw(System.Drawing.Graphics g, RectangleF r)
        {
            using (GraphicsPath path = new GraphicsPath())
            {
                path.AddEllipse(r);
                using (PathGradientBrush p = new PathGradientBrush(path))
                {
                    // The gradient center sits one third across and down the rectangle, so color1
                    // is strongest off-center toward the upper left.
                    p.CenterPoint = new PointF(r.Left + r.Width / 3f, r.Top + r.Height / 3f);
                    p.CenterColor = color1;
                    p.SurroundColors = new Color[] {color2};
                    g.FillEllipse(p, r);
                    using (Pen pen = new Pen(color2))
                    {
                        g.DrawEllipse(pen, r);
                    }
                }
            }
        }
    }

}
