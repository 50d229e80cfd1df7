/*
 * Plots one circle per business field, with x as growth rate minus market growth and y as ROCE
 * minus WACC, both on fixed percent scales. SetData rebuilds the point list and puts both
 * reference lines at zero. DrawChart then fills and frames the plot area, draws the numbered
 * circles clamped to the axis ranges, and draws the reference lines last so they lie on top. The
 * constructor sets the titles, percent formats and the initial scale ranges.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using Evdavik;
using Evdavik.Services;

using Evdavik.Render;
using Evdavik.Elements.Render;
using Evdavik.Elements.Table;
using Evdavik.Elements.Chart;
using Evdavik.Documents;

using static Evdavik.Services._CentralServices;

using teldarel.gp;
using teldarel.common;
using teldarel.data.value;
using teldarel.data.collection;
using teldarel.data.management;

namespace norlebex.GFAnalyse
{
    public class RFVMatrixChart : ChartDef
    {
        public void SetData(Geschaeftsfelder sgf)
        {
            data.Clear();
            for (int i = 0; i < sgf.Length; i++)
            {
                var sgfdat = sgf[i];
                // For example, a growth rate of 0.08 against a market growth of 0.05 gives x =
                // 0.03.
                var pointsgf = new pointdata((float)(sgfdat.wachstumsrate - sgfdat.marktwachstum), (float)(sgfdat.ROCE() - sgfdat.WACC));
                // A field with either coordinate NaN is dropped, so later indexes in data do not
                // follow the field order.
                if (!float.IsNaN(pointsgf.x) & !float.IsNaN(pointsgf.y))
                    data.Add(pointsgf);
            }
            vertline = 0;
            horzline = 0;
            XAxis.topgap = 0;
            // Crossing both axes at their minimum puts the axis lines on the left and bottom edges
            // rather than through the zero point.
            XAxis.axiscross = XAxis.minvalue;
            YAxis.axiscross = YAxis.minvalue;
        }
        /// <summary>
        /// Immutable plotted point in axis units, with a fixed radius of 7 pixels.
        /// </summary>
        protected class pointdata
        {
            public readonly float x;
            public readonly float y;
            public readonly float radius;
            public pointdata(float x, float y)
            {
                this.x = x;
                this.y = y;
                this.radius = 7;
            }
        }
        /// <summary>
        /// Data values at which VertGrid draws the horizontal and vertical reference lines. NaN
        /// suppresses a line.
        /// </summary>
        private float horzline;
        private float vertline;
        protected readonly List<pointdata> data;
        public RFVMatrixChart(bool printing)
        {
            var translat = Central.Instance.Translator();
            data = new List<pointdata>();
            if (printing)
                titel.Text = translat["VC.FV"];

            YAxis.Titel.Text = translat["VC.Ueberrendendite"];
            XAxis.Titel.Text = translat["VC.Marktanteilsveraenderung"];

            XAxis.witharrow = false;
            YAxis.witharrow = false;

            XAxis.numberformat = teldarel.common.currency.percentnodigit;
            YAxis.numberformat = teldarel.common.currency.percentnodigit;
            SetXScale(-0.05f, 0.20f, 0.10f);
            SetYScale(-0.10f, 0.30f, 0.10f);
        }

        /// <summary>
        /// CashLine and CashRev scale a value by GFExtension.cash and back.
        /// </summary>
        protected float CashLine(float x) { return (float)(x * GFExtension.cash); }
        protected float CashRev(float Y) { return (float)(Y / GFExtension.cash); }

        protected override void DrawChart(Graphics g)
        {
            var area = chartrect;
            g.FillRectangle(Brushes.White, chartrect);

            g.DrawRectangle(Pens.Black, chartrect.X, chartrect.Y, chartrect.Width, area.Height);

            // The font is used only to measure the height of "88", and it is disposed right after
            // measuring.
            var symbolfont = new Font("Arial", 8f, FontStyle.Regular);
            var symbolsize = g.MeasureString("88", symbolfont);
            symbolfont.Dispose();

            int i = 0;
            foreach (var sgf in data)
            {
                // Out-of-range values are clamped onto the plot border. For example, x = 0.35 with
                // a maximum of 0.20 is drawn at 0.20.
                var xvalue = Math.Min(XAxis.maxvalue, Math.Max(XAxis.minvalue, sgf.x));
                var yvalue = Math.Min(YAxis.maxvalue, Math.Max(YAxis.minvalue, sgf.y));
                // Subtracting the radius turns the centre into the top-left corner that DrawCircle
                // expects.
                var x = area.Left + XAxis.ScaleValue(xvalue) - sgf.radius;
                var scaledpoint = new RectangleF(x, area.Top + YAxis.ScaleValue(yvalue) - sgf.radius,
                    2 * sgf.radius, 2 * sgf.radius);
                // The running index i selects the circle's symbol, so it counts plotted points
                // only.
                DataCircle.DrawCircle(i, g, scaledpoint.Location, 2 * sgf.radius);
                if (scaledpoint.Height > symbolsize.Height)
                    scaledpoint.Y += (scaledpoint.Height - symbolsize.Height) / 2;
                if (scaledpoint.Height < symbolsize.Height)
                {
                    scaledpoint.Y -= (symbolsize.Height - scaledpoint.Height) / 2;
                    scaledpoint.Height = symbolsize.Height;
                }
                scaledpoint.X -= 50;
                scaledpoint.Width += 100;
                i++;
            }
            // HorzGrid draws nothing here, while VertGrid draws both reference lines.
            HorzGrid(g);
            VertGrid(g);
        }

        #region Überschreibungen

        /// <summary>
        /// True when horzline divided by the cash factor exceeds vertline.
        /// </summary>
        protected bool ECondition()
        {
            return CashRev(horzline) > vertline;
        }
        protected override void HorzGrid(Graphics g) { }

        /// <summary>
        /// Both lines are converted from data values to pixels relative to the plot rectangle.
        /// </summary>
        protected override void VertGrid(Graphics g)
        {
            if (!float.IsNaN(horzline))
            {
                float yPosLine = chartrect.Y + YAxis.ScaleValue(horzline);
                g.DrawLine(Pens.Black, chartrect.X, yPosLine, chartrect.Right, yPosLine);
            }
            if (!float.IsNaN(vertline))
            {
                float xPosLine = chartrect.Left + XAxis.ScaleValue(vertline);
                g.DrawLine(Pens.Black, xPosLine, chartrect.Top, xPosLine, chartrect.Bottom);
            }
        }

        /// <summary>
        /// Unless the axis is fixed, the labels are cleared and the range is reset to 0..100 with
        /// no major tick.
        /// </summary>
        public override void ScaleXAxis()
        {
            if (!XAxis.fixedscale)
            {
                XAxis.ticklabels.Clear();
                XAxis.maxvalue = 100;
                XAxis.minvalue = 0;
                XAxis.majortick = 0;
            }
        }

        /// <summary>
        /// Only the tick labels are cleared; the range is left as set before.
        /// </summary>
        public override void ScaleYAxis()
        {
            if (!YAxis.fixedscale)
            {
                YAxis.ticklabels.Clear();
            }
        }

        #endregion
    }
}
