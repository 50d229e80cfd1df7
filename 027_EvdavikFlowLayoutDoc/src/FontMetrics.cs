using System.Linq;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
    /// <summary>
    /// This class calculates the baslines (top and bottom) for a given sized font
    /// CAUTION: Baseline must be called once you got a graphic that has been resized (not from the form.CreateGraphics())
    /// </summary>
    public class FontMetrics
    {
        Font m_Font;
        float m_height;
        float m_line;
        float m_topline;
        float m_baseline;

        public FontMetrics() { }
        public FontMetrics(Font font)
        {
            Font = font;
        }
        /// <summary>
        /// defines the line height for this font, line spacing and ascent/descent between line are computed else where
        /// </summary>
        public float Line => m_line;
        /// <summary>
        /// The whole height of the font
        /// </summary>
        public float Height => m_height;
        /// <summary>
        /// The smaller line for this font
        /// </summary>
        public float Topline => m_topline;
        /// <summary>
        /// The bottom line for this font
        /// </summary>
        public float Baseline => m_baseline;

        public float Center => (m_baseline + m_topline) / 2;

        /// <summary>
        /// The font to use
        /// </summary>
        public Font Font { get => m_Font; set => m_Font = value; }

        /// <summary>
        /// Converts design-unit metrics into pixels for this Graphics, scaled by font height over
        /// em height. It must be called before any property is read.
        /// </summary>
        public void Update(Graphics g)
        {
            FontFamily fm = Font.FontFamily;
            float baseline = fm.GetCellAscent(Font.Style);
            float emhSize = fm.GetEmHeight(Font.Style);
            m_height = Font.GetHeight(g);

            float ratio = m_height / emhSize;
            m_baseline = baseline * ratio;
            // The +1 nudges the top line one pixel down.
            m_topline = (baseline + fm.GetCellDescent(Font.Style) - emhSize) * ratio + 1;
            m_line = fm.GetLineSpacing(Font.Style) * ratio;
        }

        public float StringWidth(Graphics g, string text)
        {
            return g.MeasureString(text, Font, new PointF(0, 0), StringFormat.GenericTypographic).Width;
        }
    }
}
