/*
 * Assembles the credit-management report as a paragraph of five renderers in a fixed order: fact
 * sheet, Bonitaet statement table, Covenants statement table, financial-ratio rating and footnote.
 * SetDocument and SetData reach the children by index, so that order must stay in step with the
 * constructor. TrendCell draws the small per-row line chart used by the statement tables.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using Evdavik;
using Evdavik.Render;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using teldarel.data;
using norlebex.uprofil.data;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Numerics;
using norlebex.uprofil;
using Evdavik.Services;
using static teldarel.data.JAConfig;
using teldarel.MJPlanung;
using teldarel.risiken.ProbabilityOfDefault;

namespace norlebex.Bonitaet
{
    [ReportAttribute("Bonitaetsmanagement", "Bonitätsmanagement")]
    public class ReportBonitaet : Paragraph, IRenderDocument
    {
        public ReportBonitaet()
            : base()
        {
            // Stops construction with InvalidOperationException when the catalog has no "Bonitaet"
            // report definition.
            var jaconfig = Central.Instance.Catalog().JAConfig();
            if (!jaconfig.Reports.ContainsKey("Bonitaet"))
            {
                throw new InvalidOperationException(string.Format("Report Definition {0} existiert nicht", "Bonitaet"));
            }

            Add(new RenderBonitaetData());
            Add(new RenderBonitaetJahresabschluss(jaconfig.Reports["Bonitaet"].AllLines));
            Add(new RenderBonitaetJahresabschluss(jaconfig.Reports["Covenants"].AllLines));
            Add(new RenderFinanzkennzahlenrating());
            Add(new RenderFootnote());
        }

        /// <summary>
        /// Passes the document only to the first three children; the rating and the footnote get
        /// their data in SetData.
        /// </summary>
        public void SetDocument(IDocument doc)
        {
            (this[0] as RenderBonitaetData).SetDocument(doc);
            (this[1] as RenderBonitaetJahresabschluss).SetDocument(doc);
            (this[2] as RenderBonitaetJahresabschluss).SetDocument(doc);
        }

        public override void SetData(Paragraph ri)
        {
            (this[0] as RenderBonitaetData).SetDocument(ri.Document);
            (this[1] as RenderBonitaetJahresabschluss).SetDocument(ri.Document);
            (this[2] as RenderBonitaetJahresabschluss).SetDocument(ri.Document);

            // The financial-ratio rating is built from the last actual annual statement, with the
            // document culture used for formatting.
            var ja = ri.Document.Get(JA.ISTJAHRESABSCHLUESSE);
            var culture = ri.Document.Culture();
            (this[3] as RenderFinanzkennzahlenrating).SetData(new MehrjahresFinanzrating( GewichteFinanzrating.CurrentInstance, ja.letzter(), FinanzratingFunction.rconstants.fkr()), culture, "");
            (this[4] as RenderFootnote).SetDocument(ri.Document);
        }
    }

    public class TrendCell : Evdavik.Elements.Table.TableCell
    {
        #region Data

        /// <summary>
        /// Points to plot, or null when there is nothing drawable.
        /// </summary>
        double[] m_points;
        double m_min;
        /// <summary>
        /// m_step is the horizontal pixel gap between points. theight is the pixel height per unit
        /// of value.
        /// </summary>
        float m_step;
        const int twidth = 15;
        double theight;

        #endregion

        #region Constructors

        public TrendCell(double[] points)
        {
            m_points = points;
            m_min = points.Min();
            var max = points.Max();
            // The 15-pixel width is shared between the gaps: three points give 7.5 pixels each.
            m_step = (float)twidth / (points.Length - 1);
            // NaN or infinite extremes, or fewer than two points, leave m_points null so that Draw
            // paints only the base cell.
            if (m_min.IsNaNOrInfinity() || max.IsNaNOrInfinity() || points.Length < 2)
            {
                m_points = null;
            }
            // A flat series uses a scale of 7, though every offset from the minimum is zero
            // anyway. Otherwise the value range is stretched to 15 pixels: with min 2 and max 5,
            // one unit becomes 5 pixels.
            if (m_min == max)
                theight = 7;
            else
                theight = 15 / (max - m_min);
        }


        #endregion

        #region Methods

        public override System.Drawing.Size Render(System.Drawing.Graphics g, Evdavik.Elements.Table.TableColumnWidth width)
        {
            // The cell has a fixed size of 17 by 17, leaving a one-pixel margin around the
            // 15-pixel plot.
            width.realwidth = twidth + 2;
            return new Size(twidth + 2, 15 + 2);
        }

        public override void Draw(System.Drawing.Graphics g, System.Drawing.Point pos)
        {
            base.Draw(g, pos);
            if (m_points != null)
            {
                List<PointF> pf = new List<PointF>();
                for (int i = 0; i < m_points.Length; i++)
                {
                    // y is measured up from the bottom edge, so larger values sit higher in the
                    // cell.
                    pf.Add(new PointF(pos.X + 1 + (i * m_step), (float)(pos.Y + size.Height - 1 - (m_points[i] - m_min) * theight)));
                }
                try
                {
                    // Any exception from DrawLines is caught, leaving the cell without a line.
                    g.DrawLines(Pens.Blue, pf.ToArray());
                }
                catch (Exception)
                {
                    
                }
                
            }
        }
        #endregion
    }
}
