/*
 * Draws a wave curve above an inner element. Layout reserves top space in proportion to the inner
 * width. For a single lowercase character, it also measures the blank rows above the rendered
 * glyph so the curve can sit partly in that space. Draw places the curve at the top, shifted down
 * by offsety.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Evdavik.FlowLayoutDoc
{
    public class TildeElement : FrameElement
    {
        float offsety;

        public TildeElement(IFlowElement inside)
            : base(inside)
        {
            m_framespace = new Padding() { top = 3 };
        }

        public override void Layout(FlowLayout l)
        {
            m_inside.Layout(l);
            offsety = 0f;
            // A new Padding on each Layout keeps earlier adjustments from accumulating. The top
            // space is 0.3 of the inner width, and at least 3.
            m_framespace = new Padding() { top = Math.Max(0, Math.Max(3, 0.3f * m_inside.Size.Width)) };
            if ((m_inside as FlowTextElement) is FlowTextElement && (m_inside as FlowTextElement).Text.Length == 1 && Char.IsLower((m_inside as FlowTextElement).Text[0]))
            {
                int topwhite = GlyphTopWhite((m_inside as FlowTextElement).Text, l.g, (m_inside as FlowTextElement).Format.Font) - 1;
                if (l.g.DpiY > 200) topwhite--;
                // The blank rows are split between shrinking the top space and moving the curve
                // down: with top 3 and topwhite 5, offsety becomes 2 and top becomes 0.
                offsety = Math.Max(0, topwhite - m_framespace.top);
                m_framespace.top = Math.Max(0, m_framespace.top - topwhite);
            }
            if (m_inside.Size.Width < 6)
            {
                // Narrow inner elements get side space; width 4 gets 1 on each side.
                m_framespace.left = Math.Max(1, (6 - m_inside.Size.Width) / 2);
                m_framespace.right = m_framespace.left;
            }
            SetSize();
        }

        public override void Draw(Graphics g)
        {
            DrawBackground(g);
            this.m_inside.Draw(g);

            float iWidth = this.Size.Width;

            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            var p = new Pen(Color.Black, 1);
            float factor = 0.4f;
            // The curve spans 80% of the width starting 10% in, with control points at its thirds
            // raised and lowered by 0.4 of the width.
            float p1y = Top + (iWidth * factor) / 2 + offsety;

            float p1x = Left + 0.1f * iWidth;
            PointF p1 = new PointF(p1x, p1y + 1);
            PointF p2 = new PointF(p1x + 0.8f * iWidth / 3, p1y - iWidth * factor);
            PointF p3 = new PointF(p1x + 0.8f * iWidth * 2 / 3, p1y + iWidth * factor);
            PointF p4 = new PointF(p1x + 0.8f * iWidth, p1y - 1);

            g.DrawBezier(p, p1, p2, p3, p4);

            p.Dispose();
        }

        protected int GlyphTopWhite(string text, Graphics g, Font font)
        {
            SizeF size = g.MeasureString(text, font);
            using (var bmp = new Bitmap((int)Math.Ceiling(size.Width), (int)Math.Ceiling(size.Height), System.Drawing.Imaging.PixelFormat.Format24bppRgb))
            {
            var gt = Graphics.FromImage(bmp);
            if (gt != null)
            {
                {
                    gt.Clear(Color.White);
                    gt.DrawString(text, font, Brushes.Black, new PointF(0, 0));
                    gt.Dispose();
                    for (int y = 0; y < bmp.Height; y++)
                    {
                        for (int x = 0; x < bmp.Width; x++)
                        {
                            var p = bmp.GetPixel(x, y).R;
                            // Any pixel whose red is below 255, antialiased grey included, counts
                            // as ink. A blank image returns its height, and a null Graphics
                            // returns -1.
                            if (p != 0xFF)
                            {
                                return y;
                            }
                        }
                    }
                    return bmp.Height; //on n'a rien trouvé..
                }
            }
            else return -1;
            }
        }
    }
}
