/*
 * Renders the overall rating grid for the SuP data, business risk profile against financial risk
 * profile. RenderTable reads the stored profile and computes a financial rating from the latest
 * actual annual statement. It highlights the matching grid cell and prints the net PD for that
 * cell below the grid. SetDocument must be called before RenderTable.
 */
using System;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Elements.Table;
using System.Drawing;

namespace norlebex.Bonitaet
{
    public class RenderSuPGesamt : TableRenderInfo, IRenderDocument
    {
        /// <summary>
        /// Six rows follow the order of rows, and five columns follow the order of cols; "--" is
        /// printed as shown.
        /// </summary>
        public String[,] matrix = new string[,] {  { "--", "BBB", "A-", "A", "AA" },
                                                    {"BB-", "BB", "BBB", "A-", "A"},
                                                    { "B+", "BB-", "BB+","BBB","BBB+"},
                                                    { "B", "BB-", "BB", "BB+","BBB-"},
                                                    { "B-", "B+", "BB-", "BB","BB+"},
                                                    { "CCC+","B","B+","--","--"} };
        /// <summary>
        /// Same 6×5 shape and indexing as matrix, read by the same profile and rating indices.
        /// </summary>
        public String[,] nettopd = new string[,] {  { "--", "0,38%", "0,13%", "0,08%", "0,02%" },
                                                    {"2,96%", "1,84%", "0,38%", "0,13%", "0,08%"},
                                                    { "4,28%", "2,96%", "1,08%", "0,38%", "0,22%"},
                                                    { "5,79%", "2,96%", "1,84%", "1,08%", "0,63%"},
                                                    { "8,99%", "4,28%", "2,96%","1,84%","1,08%"},
                                                    { ">12,0%", "5,79%", "4,28%","--","--"} };
        /// <summary>
        /// The profile string stored in SuPData is looked up here by exact match. If it is not
        /// found, IndexOf returns -1, so no cell is highlighted and the Netto-PD cell stays empty.
        /// </summary>
        public string[] rows = new string[] {"Excellent","Strong","Satisfactory","Fair","Weak","Vulnerable"};
        public string[] cols = new string[] { "Highly Leveraged", "Aggressive", "Significant", "Intermediate", "Modest" };
            IDocument m_doc;
        public RenderSuPGesamt()
        {
            this.HorzCenterOnPage = false;
        }
        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new Evdavik.Elements.Table.TableDef();
            SuPData su = m_doc.Get(BonitaetExtension.SuP);
            teldarel.data.Jahresabschluss ja = m_doc.Get(teldarel.data.JA.ISTJAHRESABSCHLUESSE).letzter();
            double rating = new teldarel.data.MehrjahresFinanzrating(teldarel.data.GewichteFinanzrating.CurrentInstance, ja, teldarel.MJPlanung.FinanzratingFunction.rconstants.sup()).Rating();
            // Maps the rating onto a column, higher ratings lying further left. Rating 1.0 gives
            // 4-0=4 (Modest), 5.0 gives 0 (Highly Leveraged), and 2.4 gives 4-round(1.4)=3.
            // Math.Round rounds halves to even, so 2.5 gives 4-2=2. Ratings outside 0.5 to 5.5
            // give an index outside 0..4.
            int irating = 4-(int) Math.Round(rating-1);
            table.align = System.Drawing.ContentAlignment.TopLeft;
            TableRow row = table.AddRow();
            row.CopyProperties(TableStyles.Title);
            // Spans the label column plus all five grid columns, six in total.
            row.AddCell("Gesamtrating").colspan = matrix.GetLength(1) + 1;

            row = table.AddRow();
            row.CopyProperties(TableStyles.Header);
            row.AddCell("Business Risk Profile");
            row.AddCell("Financial Risk Profile").colspan = matrix.GetLength(1);

            row = table.AddRow();
            row.AddCell(String.Empty);
            row.TopFrame = new Pen(TableStyles.OuterFrameColor, 2);
            for (int j = 0; j < matrix.GetLength(1); j++)
            {
                // Column headers are read from cols by grid column index, so cols must be at least
                // as long as matrix is wide.
                row.AddCell(cols[j]).bold = true;
            }


            for (int i = 0; i < matrix.GetLength(0); i++)
            {
                row = table.AddRow();
                row.AddCell(rows[i]).bold = true;
                for (int j = 0; j < matrix.GetLength(1); j++)
                {
                    var c= row.AddCell(matrix[i, j]);
                    // Only one cell can match: the profile's row and the rating's column. An
                    // out-of-range irating matches none.
                    if ( (Array.IndexOf(rows,su.Profile) == i) && (j == irating))
                    {
                        c.brush = Brushes.Orange;
                    }
                }
            }
            row = table.AddRow();
            row.CopyProperties(TableStyles.Header);
            row.AddCell(String.Empty).colspan = matrix.GetLength(1) + 1;
            row = table.AddRow();
            row.bold = true;
            row.AddCell("Netto-PD");
            int profiliindex = Array.IndexOf(rows, su.Profile);
            // Guards both indices, because an unknown profile or an out-of-range rating would
            // otherwise throw IndexOutOfRangeException.
            var ce=row.AddCell((profiliindex < 0 || irating<0 || irating>4) ? String.Empty : nettopd[profiliindex,irating]);
            ce.colspan=matrix.GetLength(1);
            ce.align = ContentAlignment.MiddleCenter;
            table.Columns[0].minwidth =40;
            // Lets the label column grow to the page width less 20.
            table.Columns[0].maxwidth = (int) (Math.Round(r.pagewidth) -20);
            TableStyles.DefaultTableFrame(table);
            table.Render(r.g);
            table.usefullwidth(r.g, (int) Math.Round(r.pagewidth));
        }

        public void SetDocument(IDocument doc)
        {
            m_doc = doc;
        }
    }
}
