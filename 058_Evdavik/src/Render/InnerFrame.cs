/*
 * Keeps a padding margin around some inner content and draws the frame parts for it at the origin
 * of the current Graphics transform. BeginRender shrinks the page width and both page heights by
 * the padding before layout, and EndRender adds the same amounts back, so the two must be called
 * as a pair. DrawBackground fills a gradient, DrawFrame draws a border and DrawFrameShadow a soft
 * shadow, the last two only when FrameEmpty is false.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Drawing2D;

namespace Evdavik.Render
{
    public class InnerFrame
    {
        protected Margins m_innerpadding;

        /// <summary>
        /// A frame counts as absent when the color equals Color.Empty or all four paddings are
        /// zero, so with the constructor's zero padding nothing is drawn whatever the color.
        /// </summary>
        public bool FrameEmpty(Color framecolor)
        {
            return framecolor.Equals(Color.Empty) ||
                m_innerpadding.Left == 0 & m_innerpadding.Right == 0 & m_innerpadding.Top == 0 & m_innerpadding.Bottom == 0;
        }

        public Margins InnerPadding => m_innerpadding;

        /// <summary>
        /// The int sum is checked, so an overflowing Top plus Bottom throws OverflowException.
        /// </summary>
        public float InnerPaddingHeight => checked(m_innerpadding.Top + m_innerpadding.Bottom);

        public float InnerPaddingWidth => m_innerpadding.Left + m_innerpadding.Right;

        public InnerFrame() => m_innerpadding = new Margins(0, 0, 0, 0);

        public void BeginRender(RenderLayoutArgs r)
        {
            r.pagewidth -= InnerPaddingWidth;
            r.firstpageheight -= InnerPaddingHeight;
            r.defaultpageheight -= InnerPaddingHeight;
        }

        public void DrawBackground(
          Graphics g,
          Color FromColor,
          Color tocolor,
          SizeF innersize)
        {
            using (var linearGradientBrush = new LinearGradientBrush(new PointF(0.0f, 0.0f), new PointF(0.0f, innersize.Height), FromColor, tocolor))
            {
                linearGradientBrush.GammaCorrection = true;
                g.FillRectangle(linearGradientBrush, 0.0f, 0.0f, innersize.Width, innersize.Height);
            }
        }

        public void DrawFrame(Graphics g, Color FrameColor, SizeF innersize)
        {
            // Smoothing is off for the border; afterwards the mode is set to AntiAlias, not to
            // what it was before.
            g.SmoothingMode = SmoothingMode.None;
            if (!FrameEmpty(FrameColor))
                using (var pen = new Pen(FrameColor))
                    g.DrawRectangle(pen, 0.0f, 0.0f, innersize.Width + 1f, innersize.Height + 1f);
            g.SmoothingMode = SmoothingMode.AntiAlias;
        }

        public void DrawFrameShadow(Graphics g, Color FrameColor, SizeF innersize)
        {
            if (FrameEmpty(FrameColor))
                return;
            // Example for a 100 by 50 inner size: the frame spans 0..101 by 0..51 and the shifted
            // copy 2..103 by 2..53, so excluding the frame leaves a 2-unit band along the right
            // and bottom.
            var rectangleF = new RectangleF(0.0f, 0.0f, innersize.Width + 1f, innersize.Height + 1f);
            rectangleF.Offset(2f, 2f);
            using (Region region = new Region(rectangleF))
            {
                rectangleF.Offset(-2f, -2f);
                region.Exclude(rectangleF);
                using (var brush = new SolidBrush(Color.FromArgb(40, FrameColor)))
                    g.FillRegion(brush, region);
                // The band is filled again one unit further out at half the alpha, so the shadow
                // fades outward.
                region.Translate(1, 1);
                using (var brush = new SolidBrush(Color.FromArgb(20, FrameColor)))
                    g.FillRegion(brush, region);
            }
        }

        public void EndRender(RenderLayoutArgs r)
        {
            r.pagewidth += InnerPaddingWidth;
            r.firstpageheight += InnerPaddingHeight;
            r.defaultpageheight += InnerPaddingHeight;
        }
    }
}
