/*
 * Line chart that marks one sample point with red guide lines and a label. The guide lines run
 * from the bottom edge up to the point and from the left edge across to it.
 */
using Evdavik.Elements.Chart;
using System.Drawing;
using System.Windows.Forms;

namespace norlebex.Assets
{
    public class LineChartWithSample : LineChart
    {
        public PointF Sample;
        public LineChartWithSample()
            : base()
        { }

        protected override void DrawChartOnTop(Graphics g)
        {
            base.DrawChartOnTop(g);
            // Nothing is drawn when the point lies outside either axis range.
            if (Sample.X >= XAxis.minvalue && Sample.X <= XAxis.maxvalue
                && Sample.Y >= YAxis.minvalue && Sample.Y <= YAxis.maxvalue)
            {
                float x = XAxis.ScaleValue(Sample.X);
                float y = YAxis.ScaleValue(Sample.Y);
                g.DrawLine(Pens.Red, chartrect.Left + x, chartrect.Bottom, chartrect.Left + x, chartrect.Top + y);
                g.DrawLine(Pens.Red, chartrect.Left, chartrect.Top + y, chartrect.Left + x, chartrect.Top + y);
                // When the point is more than 100 pixels from the left edge, the label is
                // right-aligned and placed 5 pixels to its left, otherwise 5 pixels to its right.
                // For example, Y = 0.125 and X = 3 print as "12.5%:3".
                using (var font = new System.Drawing.Font(FontFamily.GenericSansSerif, 10))
                using (var format = new StringFormat() { Alignment = x > 100 ? StringAlignment.Far : StringAlignment.Near, LineAlignment = StringAlignment.Near })
                    g.DrawString(
                        string.Format("{0:0.#%}:{1:g}", Sample.Y, Sample.X),
                        font, Brushes.Red,
                        new PointF(chartrect.Left + x + (x > 100 ? -5 : 5), chartrect.Top + y + 5),
                        format);
            }
        }
    }
}
