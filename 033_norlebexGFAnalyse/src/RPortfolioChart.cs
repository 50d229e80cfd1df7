/*
 * Draws a market portfolio matrix with both axes running from 0 to 4. The plot is split into a
 * three-by-three grid with a dashed diagonal, and one circle is drawn per business field. setdata
 * takes each field's success-potential score and industry-attractiveness score, passes both
 * through PowScale and keeps the points that are not NaN. The constructor calls ScaleXAxis and
 * ScaleYAxis, which set the 0..4 range and place the low, middle and high labels at the centres of
 * the thirds.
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
using teldarel.data.management;

namespace norlebex.GFAnalyse
{
    public class RPortfolioChart : ChartDef
    {
        protected class pointdata
        {
            public float x;
            public float y;
            public float radius;
            public pointdata(float x, float y)
            {
                this.x = x;
                this.y = y;
                this.radius = 7;
            }
        }
        protected List<pointdata> data;
        /// <summary>
        /// Exponent of the power curve in PowScale.
        /// </summary>
        const float exponent = 1.6f;

        public RPortfolioChart(bool printing)
        {
            var translat = Central.Instance.Translator();
            data = new List<pointdata>();
            if (printing)
                titel.Text = translat["VC.Marktportfolioanalyse"];

            YAxis.Titel.Text = translat["VC.Marktattraktivitaet"];
            XAxis.Titel.Text = translat["VC.Wettbewerbsvorteil"];
            ScaleXAxis();
            ScaleYAxis();

            XAxis.witharrow = false;
            YAxis.witharrow = false;
        }

        protected override void DrawChart(Graphics g)
        {
            var area = chartrect;
            using (var areabrush = new SolidBrush(Color.FromArgb(247, 232, 213)))
                g.FillRectangle(areabrush, area);
            g.DrawRectangle(Pens.Black, area.X, area.Y, area.Width, area.Height);

            // The truncated width is split by integer division. A width of 301 gives lines at 100
            // and 200, which leaves the last column 101 wide.
            int wstep = (int)area.Width / (3);
            int hstep = (int)area.Height / (3);
            using (var dashpen = new Pen(Color.Black) { DashStyle = DashStyle.Dash })
                g.DrawLine(dashpen, area.Location, new PointF(area.Right, area.Bottom));

            g.DrawLine(Pens.Black, area.Left, area.Top + hstep, area.Right, area.Top + (hstep));
            g.DrawLine(Pens.Black, area.Left, area.Top + 2 * hstep, area.Right, area.Top + 2 * hstep);

            g.DrawLine(Pens.Black, area.Left + wstep, area.Top, area.Left + wstep, area.Bottom);
            g.DrawLine(Pens.Black, area.Left + 2 * wstep, area.Top, area.Left + 2 * wstep, area.Bottom);

            SizeF symbolsize;
            using (var symbolfont = new Font("Arial", 8f, FontStyle.Regular))
                symbolsize = g.MeasureString("88", symbolfont);

            int i = 0;
            foreach (var sgf in data)
            {
                // Points are not clamped, and PowScale can return up to about 4.4, so a point may
                // lie past the border.
                var scaledpoint = new RectangleF(area.Left +
                    XAxis.ScaleValue(sgf.x) - sgf.radius, area.Top + YAxis.ScaleValue(sgf.y) - sgf.radius,
                    2 * sgf.radius, 2 * sgf.radius);
                DataCircle.DrawCircle(i, g, scaledpoint.Location, 2 * sgf.radius);
                i++;
                if (scaledpoint.Height > symbolsize.Height)
                    scaledpoint.Y += (scaledpoint.Height - symbolsize.Height) / 2;
                if (scaledpoint.Height < symbolsize.Height)
                {
                    scaledpoint.Y -= (symbolsize.Height - scaledpoint.Height) / 2;
                    scaledpoint.Height = symbolsize.Height;
                }
                scaledpoint.X -= 50;
                scaledpoint.Width += 100;
            }
        }

        /// <summary>
        /// Potenzfunktion für negative Basiswerte
        /// </summary>
        /// <param name="x">Basiswert</param>
        /// <param name="y">Potenz</param>
        public float Pow(float x, float y)
        {
            // Applies the power to the magnitude and restores the sign. For example, Pow(-8, 1/3)
            // gives -2.
            return (float)(Math.Sign(x) * Math.Pow(Math.Abs(x), y));
        }
        /// <summary>
        /// Potenzskalierung des Portfolios
        /// </summary>
        public float PowScale(float x)
        {
            // x=2 ist Mittelpunkt ohne Skaliserung 
            // f(x)= 2+2*sign*((|x-2|+1)^-1.6-1)/(3^-1.6-1)
            float y = x;
            // Maps 0 to 0, 2 to 2 and 4 to 4, and stretches values away from the midpoint: 3
            // becomes about 3.62. At x = 2, Math.Sign returns 0, so y is exactly 2. NaN input is
            // returned unchanged.
            if (!float.IsNaN(x))
                y = (float)(2.0 + 2.0 * Math.Sign(x - 2) * (Pow(Math.Abs(x - 2) + 1, -exponent) - 1) / (Pow(3, -exponent) - 1));

            return y;
        }

        #region Überschreibungen

        public override void ScaleXAxis()
        {
            var translat = Central.Instance.Translator();
            if (!XAxis.fixedscale)
            {
                XAxis.ticklabels.Clear();
                XAxis.maxvalue = 4;
                XAxis.minvalue = 0;
                XAxis.majortick = 0;
                XAxis.topgap = 0;

                // 2/3, 2 and 10/3 are the centres of the three equal bands on the 0..4 range.
                XAxis.ticklabels.Add(2f / 3f, translat["VC.Unterdurchschnitt"]);
                XAxis.ticklabels.Add(2, translat["VC.Durchschnitt"]);
                XAxis.ticklabels.Add(10f / 3f, translat["VC.Ueberdurchschnitt"]);
            }
        }

        public override void ScaleYAxis()
        {
            var translat = Central.Instance.Translator();
            if (!YAxis.fixedscale)
            {
                YAxis.ticklabels.Clear();
                YAxis.maxvalue = 4;
                YAxis.minvalue = 0;
                YAxis.majortick = 0;
                YAxis.topgap = 0;

                // Same band centres as the X axis, with low, middle and high labels.
                YAxis.ticklabels.Add(2f / 3f, translat["VC.Niedrig"]);
                YAxis.ticklabels.Add(2, translat["VC.Mittel"]);
                YAxis.ticklabels.Add(10f / 3f, translat["VC.Hoch"]);
            }
        }

        #endregion

        #region Daten

        /// <summary>
        /// Each point's x comes from the success-potential score and its y from the
        /// industry-attractiveness total, both for field i and both passed through PowScale.
        /// </summary>
        public void setdata(Geschaeftsfelder sgf, Erfolgspotential ep, BranchenRating branchen)
        {
            data.Clear();
            for (int i = 0; i < sgf.Length; i++)
            {
                var pointsgf = new pointdata(
                    PowScale(ep.scoreSGF(katalog.Erfolgspotentiale, sgf[i])),
                    PowScale(branchen.GesamtSGF(katalog.Branchenattraktivitaet, sgf[i])));
                // Fields with a NaN coordinate are skipped, so data indexes may not match the
                // field indexes.
                if (!float.IsNaN(pointsgf.x) & !float.IsNaN(pointsgf.y))
                    data.Add(pointsgf);
            }
        }
        #endregion
    }
}
