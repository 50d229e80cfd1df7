/*
 * Builds the crisis diagnosis table: rows for success potentials, financial rating and crisis
 * questions, each with its value and a traffic light, followed by a combined result row. SetData
 * must run before RenderTable, because it fills the values and the result and sets ampel, which
 * RenderTable uses for every light.
 */
using static Evdavik.Documents.DocumentServices;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Controls;
using Evdavik.Formatting;
using Evdavik.Render;
using Evdavik.Elements.Render;
using Evdavik.Elements.Table;
using Evdavik.Streaming.Xml;
using Evdavik.Base;

using static Evdavik.Services._CentralServices;

using teldarel.gp;
using teldarel.communication;
using teldarel.common;
using teldarel.data;
using teldarel.data.value;
using teldarel.data.collection;
using teldarel.data.management;
using norlebex.GFAnalyse.definition;
using System.Drawing;

namespace norlebex.GFAnalyse
{
    public class RenderKrise : TableRenderInfo
    {
        /// <summary>
        /// In order: success-potential score, financial rating, normalised crisis-question score.
        /// </summary>
        double[] values;
        double result;
        Ampel ampel;
        public RenderKrise()
        {
            values = new double[3];
        }
        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef() { align = System.Drawing.ContentAlignment.TopLeft };
            var translat = Central.Instance.Translator();
            if (r.printing)
            {
                var titlerow = table.AddRow();
                titlerow.CopyProperties(TableStyles.Title);
                titlerow.AddCell(translat["VC.Krisendiagnose"]).colspan = 3;
                titlerow.isheader = true;
            }
            var row = table.AddRow();
            row.AddCell(translat["VC.Erfolgspotentiale"]);
            row.AddCell(values[0].ToString("0.0")).align = ContentAlignment.MiddleCenter;
            row.AddCell(new FullAmpelCell(ampel.Light(values[0]), ""));
            row = table.AddRow();
            row.AddCell(translat["VC.Finanzrating"]);
            row.AddCell(values[1].ToString("0.0")).align = ContentAlignment.MiddleCenter;
            row.AddCell(new FullAmpelCell(ampel.Light(values[1]), ""));
            row = table.AddRow();
            row.AddCell(translat["VC.Krisenfragen"]);
            row.AddCell(values[2].ToString("0.0")).align = ContentAlignment.MiddleCenter;
            row.AddCell(new FullAmpelCell(ampel.Light(values[2]), ""));
            // The thicker bottom frame separates the three inputs from the result row.
            row.BottomFrame = new Pen(TableStyles.OuterFrameColor, 2);

            row = table.AddRow();
            row.AddCell(translat["VC.Krisendiagnose"]);
            row.AddCell(result.ToString("0.0")).align = ContentAlignment.MiddleCenter;
            row.AddCell(new FullAmpelCell(ampel.Light(result), ""));

            table.Columns[0].maxwidth = 180;
            table.Columns[1].fixedwidth = 120;
            table.Columns[2].fixedwidth = 120;
            TableStyles.DefaultTableFrame(table);
            table.Render(r.g);
        }
        public void SetData(Erfolgspotential ep, Erfolgspotential kf, teldarel.data.Jahresabschluss j, Evdavik.Documents.IDocument doc)
        {
            // The success-potential score is shifted up by 1.
            values[0] = 1.0f + ep.score(katalog.Erfolgspotentiale, doc.Get<Geschaeftsfelder>(GFExtension.SGF));
            values[1] = (float)j["finanzrating"];
            var fragenkatalog = katalog.Krisenfragen;
            ampel = fragenkatalog.ampel;
            // The squared score is scaled by 4 over the catalogue's span. For example, 1.5 with
            // min 1 and max 5 gives 1.5.
            values[2] = (kf.scoreSquare(fragenkatalog, doc.Get<Geschaeftsfelder>(GFExtension.SGF)) * 4) / (fragenkatalog.MaxValue - fragenkatalog.MinValue);
            // A copy is sorted so that values keeps its display order.
            var val = new double[3];
            System.Array.Copy(values, val, 3);
            System.Array.Sort(val);
            // After the ascending sort, the smallest value gets weight Best and the largest gets
            // Worst. Values 1, 2 and 3 with weights 3, 2 and 1 give (3+4+3)/6 ≈ 1.67.
            result = (val[0] * fragenkatalog.wichtung.Best + val[1] * fragenkatalog.wichtung.Middle + val[2] * fragenkatalog.wichtung.Worst) / fragenkatalog.wichtung.Sum;
        }
    }
}
