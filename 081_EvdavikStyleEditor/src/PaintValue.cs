/*
 * Draws small previews of candidate style values: line widths, dash styles, arrow caps, hatches,
 * gradients and fonts. Each subclass passes one nullable value to the shared base, where
 * MatchesValue compares it with a current setting. A null value (or, for fonts, an empty name)
 * means no explicit choice and is drawn as the text "<Standard>". Each Paint draws into the given
 * rectangle with the caller's Graphics and font, and creates and disposes its own pens, brushes
 * and fonts.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;

namespace Evdavik.StyleEditor
{
    public abstract class PaintValue
    {
        object m_value;
        public abstract void Paint(Graphics g, Rectangle r, Font f);
        /// <summary>
        /// Nullable arguments arrive boxed, so a nullable without a value becomes null. Value is
        /// therefore null or the underlying type, never a Nullable.
        /// </summary>
        protected PaintValue(object value)
        {
            m_value = value; 
        }
        public object Value
        {
            get { return m_value; }
        }
        /// <summary>
        /// Null matches only null. Otherwise object.Equals decides, so a boxed float 2 matches
        /// another boxed float 2 but not a boxed int 2.
        /// </summary>
        public virtual bool MatchesValue(object reference)
        {
            if (m_value == null)
                return reference == null;
            return m_value.Equals(reference);
        }
    }
    public class PaintLine : PaintValue
    {
        public PaintLine(float? value)
            : base(value)
        { }
        public override void Paint(Graphics g, Rectangle r, Font f)
        {
            if (Value == null)
            {
                g.DrawString("<Standard>", f, Brushes.Black, r);
            }
            else
            {
                float width = (float)Value;
                g.FillRectangle(Brushes.White, r);
                using (Pen pen = new Pen(Color.Black, width))
                {
                    // The line runs horizontally through the vertical middle, 3 px in from each
                    // side: for r = (0,0,100,20) it goes from (3,10) to (97,10).
                    g.DrawLine(pen, r.Left+3, r.Top+r.Height/2, r.Right-3,r.Top+r.Height/2);
                }
            }
        }
    }
    public class PaintStyle : PaintValue
    {
        public PaintStyle(DashStyle? value)
            : base(value)
        { }
        public override void Paint(Graphics g, Rectangle r, Font f)
        {
            if (Value == null)
            {
                g.DrawString("<Standard>", f, Brushes.Black, r);
            }
            else
            {
                DashStyle style = (DashStyle)Value;
                g.FillRectangle(Brushes.White, r);
                using (Pen pen = new Pen(Color.Black, 2.5f))
                {
                    pen.DashStyle = style;
                    g.DrawLine(pen, r.Left + 3, r.Top + r.Height / 2, r.Right - 3, r.Top + r.Height / 2);
                }
            }
        }
    }
    public class ArrowStyle : PaintValue
    {
        protected bool m_IsStartCap;

        public ArrowStyle(CustomLineCaps? value, bool IsStartCap)
            : base(value) { 
            m_IsStartCap = IsStartCap;
        }
        public override void Paint(Graphics g, Rectangle r, Font f)
        {
            if (Value == null)
            {
                g.DrawString("<Standard>", f, Brushes.Black, r);
            }
            else
            {
                CustomLineCaps cap = (CustomLineCaps)Value;
                g.FillRectangle(Brushes.White, r);
                using (Pen pen = new Pen(Color.Black, 1))
                {
                    // Anti-aliasing remains set on the caller's Graphics after this returns.
                    g.SmoothingMode = SmoothingMode.AntiAlias;
                    // The horizontal scale of the current transform (matrix element M11) goes to
                    // Cap.Adapt with the pen, the cap kind and the start/end flag.
                    Cap.Adapt(pen, cap, m_IsStartCap, g.Transform.Elements[0]);
                    g.DrawLine(pen, r.Left + 6, r.Top + r.Height / 2, r.Right - 6, r.Top + r.Height / 2);
                }
            }
        }
    }
    public class BrushHatch : PaintValue
    {
        public BrushHatch(HatchStyle? value)
            : base(value)
        { }
        public override void Paint(Graphics g, Rectangle r, Font f)
        {
            if (Value == null)
            {
                g.DrawString("<Standard>", f, Brushes.Black, r);
            }
            else
            {
				// The hatch is black on white over the whole rectangle, so no separate white fill
				// comes first.
				using (Brush b = new HatchBrush((HatchStyle)Value,Color.Black,Color.White))
                {
					g.FillRectangle(b, r);
				}
            }
        }
    }
    public class Gradient : PaintValue
    {
        /// <summary>
        /// When true, the gradient peaks in white at the middle and falls to black at both ends,
        /// instead of running from black to white.
        /// </summary>
        protected bool m_center;

        public Gradient(LinearGradientMode? value, bool center)
            : base(value)
        {
            m_center = center;
        }
        public override void Paint(Graphics g, Rectangle r, Font f)
        {
            if (Value == null)
            {
                g.DrawString("<Standard>", f, Brushes.Black, r);
            }
            else
            {
                LinearGradientMode mode = (LinearGradientMode)Value;
                g.FillRectangle(Brushes.White, r);
                // Rectangle is a struct, so shrinking it affects only this copy. The shrink leaves
                // a 2 px white frame around the gradient.
                r.Inflate(-2, -2);
                using (Brush b = new LinearGradientBrush(r, Color.Black, Color.White, mode))
                {
                    if (m_center)
                        ((LinearGradientBrush)b).SetBlendTriangularShape(0.5f);
                    g.FillRectangle(b, r);
                }
            }
        }
        /// <summary>
        /// Returns one of eight points on r, relative to r's own top-left because r is first moved
        /// to the origin. Anchor 0 is the top-left, then the points go clockwise through
        /// top-middle, top-right, right-middle, bottom-right, bottom-middle and bottom-left to 7,
        /// left-middle. For r = (10,20,40,30), anchor 3 gives (40,15). Any other number gives
        /// (0,0), the same as anchor 0.
        /// </summary>
        public Point AnchorPoint(int anchor, Rectangle r)
        {
                r.Offset(-r.Left, -r.Top);
                switch (anchor)
                {
                    case 0:
                        return new Point(r.Left, r.Top);
                    case 1:
                        return new Point(r.Left + r.Width / 2, r.Top);
                    case 2:
                        return new Point(r.Right, r.Top);

                    case 3:
                        return new Point(r.Right, r.Top + r.Height / 2);
                    case 4:
                        return new Point(r.Right, r.Top + r.Height);

                    case 5:
                        return new Point(r.Left + r.Width / 2, r.Bottom);
                    case 6:
                        return new Point(r.Left, r.Bottom);

                    case 7:
                        return new Point(r.Left, r.Top + r.Height / 2);

                    default:
                        return new Point(0, 0);
                }
        }
    }
    public class PaintFont : PaintValue
    {
        /// <summary>
        /// Static, so it is shared by every font preview drawn afterwards.
        /// </summary>
        public static string SampleText = "ABCDEF-123456";
        /// <summary>
        /// Width in pixels of the font-name column. It is also the absolute x at which the sample
        /// text starts.
        /// </summary>
        public static float FontNameWidth = 150f;
        /// <summary>
        /// When set, a line is drawn along the bottom row of the item, whether or not a font name
        /// is present.
        /// </summary>
        public bool UnderlineItem;

        public PaintFont(string value)
            : base(value)
        { }
        public override void Paint(Graphics g, Rectangle r, Font f)
        {
            if (string.IsNullOrEmpty((string)Value))
            {
                g.DrawString("<Standard>", f, Brushes.Black, r);
            }
            else
            {
                RectangleF r3 = r;
                r3.Width = FontNameWidth;
                g.DrawString((string)Value, f, Brushes.Black, r3);

                // The sample column starts at x = FontNameWidth in Graphics coordinates, not
                // offset by r.Left, and takes the rest of r's width: with a width of 300 it is 150
                // wide.
                r3.X = FontNameWidth;
                r3.Width = r.Width - FontNameWidth;

                // The sample uses the named family at the same point size as the given font.
                using (Font font = new Font((string)Value, f.SizeInPoints))
                {
                    g.DrawString(SampleText, font, Brushes.Black, r3);
                }
            }
            if (UnderlineItem)
            {
                g.DrawLine(Pens.Black, r.Left, r.Bottom - 1, r.Right, r.Bottom - 1);
            }
        }
    }
}
