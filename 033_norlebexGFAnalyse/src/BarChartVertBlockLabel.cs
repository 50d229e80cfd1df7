/*
 * Draws a vertical bar chart whose bars are filled with a vertical gradient from a lightened dark
 * blue to dark blue. render first has the legend, Y axis, title and X axis render themselves so
 * their sizes are known, then derives the plot rectangle and positions each part from those sizes.
 * ScaleXAxis spaces the categories one unit apart on the X axis.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using Evdavik.Services;

using Evdavik.Documents.FormLayout;
using Evdavik.Controls;
using Evdavik.Formatting;
using Evdavik.Elements.Chart;
using Evdavik.Render;

namespace norlebex.GFAnalyse
{
    public class BarChartVertBlockLabel : BarChartVertLabel
    {
        public BarChartVertBlockLabel() : base()
        {
        }
        protected override Brush BarBrush(double value, RectangleF r)
        {
            return new LinearGradientBrush(r, ControlPaint.Light(Color.DarkBlue), Color.DarkBlue, LinearGradientMode.Vertical);
        }
        public override void render(Graphics g, float pagewidth, float firstpageheight, float defaultpageheight, bool printing = false)
        {
            Legende.render(g);
            YAxis.render(g, 150);
            // Title and X axis get the page width left after the Y axis and legend, so those two
            // must be rendered first.
            titel.render(g, pagewidth - YAxis.width - Legende.width, false);
            XAxis.render(g, pagewidth - YAxis.width - Legende.width);

            m_ChartRect = new RectangleF(YAxis.width, titel.height, XAxis.width, YAxis.height);
            titel.Location = new PointF(YAxis.width, 0);
            YAxis.Location = new PointF(0, titel.height);
            XAxis.Location = new PointF(YAxis.width, titel.height + YAxis.height);
            // The X axis position is measured from its own location at the bottom of the plot,
            // which is why the plot height is subtracted.
            XAxis.axisposition = YAxis.ScaleValue(YAxis.axiscross) - YAxis.height;
            YAxis.axisposition = XAxis.ScaleValue(XAxis.axiscross);
            Legende.Location = new PointF(chartrect.Right, 0);
        }

        public override void ScaleXAxis()
        {
            // Each category gets a half-unit margin. With three entries the range is -0.5 to 2.5,
            // so the bars sit at 0, 1 and 2.
            XAxis.maxvalue = (float)(this[0].Length - 0.5);
            XAxis.minvalue = -0.5f;
            XAxis.axiscross = -0.5f;
            XAxis.majortick = 0;
            XAxis.topgap = 0;
        }

    }
}
