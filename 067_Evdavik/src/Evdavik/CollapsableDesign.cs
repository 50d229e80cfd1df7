/*
 * Paints the parts of a CollapseBox. The base design draws a collapse icon, a gradient header and
 * an open frame, and the round design replaces the header and frame with rounded outlines. Each
 * Draw method gets the box, the paint arguments and a state flag set, and picks colours and shapes
 * from its collapsed, focused, hover and resizable bits. Adding images through AddImage switches
 * the icon from a drawn square to bitmaps.
 */
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Evdavik {
    public class RoundCollapsableDesign : CollapsableDesign {
        /// <summary>
        /// rr outlines the body and rounds only its bottom corners. rh fills the header and starts
        /// with only its top corners rounded.
        /// </summary>
        RoundRectangle rr, rh;
        public RoundCollapsableDesign() {
            rr = new RoundRectangle {
                Radius = 10,
                Rounds = RoundRectangle.Round.LeftBottom | RoundRectangle.Round.RightBottom,
                Edges = RoundRectangle.Edge.Left | RoundRectangle.Edge.Right | RoundRectangle.Edge.Bottom
            };
            rh = new RoundRectangle {
                Radius = 10,
                Rounds = RoundRectangle.Round.LeftTop | RoundRectangle.Round.RightTop
            };
        }
        public override void DrawHeaderRectangle(CollapseBox c, PaintEventArgs e, CollapseBox.CollapseBoxState state) {
            // rh keeps its flags between paints, so both bottom corners are set while the box is
            // collapsed and must be cleared again when it is expanded.
            if ((state & CollapseBox.CollapseBoxState.collapsed) != 0)
                rh.Rounds |= RoundRectangle.Round.LeftBottom | RoundRectangle.Round.RightBottom;
            else
                rh.Rounds &= ~(RoundRectangle.Round.LeftBottom | RoundRectangle.Round.RightBottom);
            Color c1, c2;
            // Focus is tested first, so a box that is both focused and hovered gets the blue pair.
            if ((state & CollapseBox.CollapseBoxState.focused) != 0) { c1 = Color.RoyalBlue; c2 = Color.LightBlue; } else
                if ((state & CollapseBox.CollapseBoxState.hover) != 0) { c1 = Color.DarkRed; c2 = Color.Orange; }
                else { c1 = Color.DarkGray; c2 = Color.LightGray; }
            // The gradient spans y from 0 to 50 in control coordinates, whatever the header's
            // height.
            using (GraphicsPath gp = rh.Path(c.HeaderRectangle))
                using (Brush b = new LinearGradientBrush(new Point(0, 0), new Point(0, 50), c1, c2)
            ) {
                e.Graphics.FillPath(b, gp);
            }
        }
        public override void DrawFrame(CollapseBox c, PaintEventArgs e, CollapseBox.CollapseBoxState state) {
            Rectangle r = c.DisplayRectangle;
            // Moves the frame below the header. For example, a 100-high display rectangle with a
            // 20-high header gives a frame starting 20 lower and 80 high. The width loses one
            // pixel so the right edge stays visible.
            r.Y += c.HeaderRectangle.Height;
            r.Width -= 1;
            r.Height -= c.HeaderRectangle.Height;
            using (GraphicsPath gp = rr.Path(r))
            using (Pen p = new Pen(Color.FromArgb(64, Color.Blue))) {
                e.Graphics.DrawPath(p, gp);
                // Resizable boxes get a short line two pixels below the frame, from 10% to 90% of
                // its width.
                if ((state & CollapseBox.CollapseBoxState.resizable) != 0)
                e.Graphics.DrawLine(p,
                    r.X + .1f * r.Width, r.Bottom + 2,
                    r.X + .9f * r.Width, r.Bottom + 2);
            }
        }
    }
    public class CollapsableDesign {
        protected ImageList m_images;
        public void AddImage(Image img) {
            // The list is created on the first image, with magenta treated as transparent.
            if (m_images == null) {
                m_images = new ImageList();
                m_images.TransparentColor = Color.Magenta;
            }
            m_images.Images.Add(img);
        }
        public System.Drawing.Size IconSize {
            get {
                // With no images the icon is drawn as a 10x10 square.
                if (m_images == null) return new Size(10, 10);
                return m_images.ImageSize;
            }
        }
        public virtual void DrawCollapseIcon(Rectangle r, CollapseBox.CollapseBoxState state, PaintEventArgs e) {
            if (m_images == null) {
                e.Graphics.FillRectangle(Brushes.White, r);
                e.Graphics.DrawRectangle(Pens.Black, r);
                e.Graphics.DrawLine(Pens.Black, r.Left + 2, r.Top + r.Height / 2, r.Right - 2, r.Top + r.Height / 2);
                // The minus stroke is always drawn. The vertical stroke that turns it into a plus
                // is added only while collapsed.
                if ((state & CollapseBox.CollapseBoxState.collapsed) == 0) {
                    return;
                }
                e.Graphics.DrawLine(Pens.Black, r.Left + r.Width / 2, r.Top + 2, r.Left + r.Width / 2, r.Bottom - 2);
            } else {
                // Image 0 shows when collapsed and image 1 when expanded, so at least two images
                // must be added before an expanded box paints.
                e.Graphics.DrawImageUnscaled(m_images.Images[((state & CollapseBox.CollapseBoxState.collapsed) == 0 ? 1 : 0)], r.Left, r.Top);
            }
        }
        public virtual void DrawHeaderRectangle(CollapseBox c, PaintEventArgs e, CollapseBox.CollapseBoxState state) {
            bool hover = (state & CollapseBox.CollapseBoxState.hover) != 0;
            using (Brush b = new LinearGradientBrush(new Point(0,0), new Point(0, 50), hover ? Color.RoyalBlue : Color.DarkGray, hover ? Color.LightBlue : Color.LightGray)) {
                e.Graphics.FillRectangle(b, c.HeaderRectangle);
            }
        }
        public virtual void DrawFrame(CollapseBox c, PaintEventArgs e, CollapseBox.CollapseBoxState state) {
            Rectangle h = c.HeaderRectangle;
            Rectangle r = c.DisplayRectangle;
            // The points run down from the header's left bottom corner, across the display bottom
            // and back up the right, leaving the top open under the header.
            PointF[] p = new PointF[4];
            using (Pen p1  = new Pen(Color.FromArgb(128, Color.Blue))){
                p[0] = new PointF(h.Left, h.Bottom - 1);
                p[1] = new PointF(r.Left, r.Bottom - 1);
                p[2] = new PointF(r.Right - 1, r.Bottom - 1);
                p[3] = new PointF(h.Right - 1, h.Bottom - 1);
                e.Graphics.DrawLines(p1, p);
                if ((state &  CollapseBox.CollapseBoxState.resizable) != 0)
                    e.Graphics.DrawLine(p1, p[1].X + .1f * (p[2].X - p[1].X), p[1].Y + 2,
                        p[1].X + .9f * (p[2].X - p[1].X), p[1].Y + 2);
            }


        }
    }
}
