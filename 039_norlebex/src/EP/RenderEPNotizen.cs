/*
 * Renders the remarks entered for questions as a two-column table in catalogue order. Only
 * questions with a non-empty remark appear. SetData must supply the EP object before rendering.
 */
using MRend = Evdavik.Render;
using teldarel.data;
using System;
using teldarel.data.erfolgspotentiale.definition;
using teldarel.data.erfolgspotentiale;
using Evdavik;
using Evdavik.Elements.Table;
using System.Drawing;
using Evdavik.Services;

namespace norlebex.EP
{
    public class RenderEPNotizen : MRend.TableRenderInfo
    {
        Erfolgspotential ep;
        public RenderEPNotizen()
        {
        }

        public override void RenderTable(MRend.RenderLayoutArgs r)
        {
            if (ep == null) throw new ArgumentNullException("RenderEPNotizen-ep");

            table = new TableDef() { align = System.Drawing.ContentAlignment.TopLeft };
            TableRow row = table.AddRow();
            TableCell tc = row.AddCell(Central.Instance.Translator()["BB.Remarks"], false);
            tc.colspan = 2; tc.CopyProperties(TableStyles.Header);
            var def = EPExtension.QCDefinition;
            Brush[] colors = new Brush[] { Brushes.White, Brushes.LightGray };
            int colorindex = 0;
            foreach (var p in def.perspektiven)
            {
                foreach (var f in p.fragen)
                {
                    antwort ant = ep.Find(f.nr);
                    // ant is null when the question has no stored answer; the null-conditional
                    // treats that the same as an empty remark.
                    if (!string.IsNullOrEmpty(ant?.remark))
                    {
                            row = table.AddRow();
                            row.brush = colors[colorindex % 2];
                            row.AddCell(f.titel, false);
                            row.AddCell(ant.remark, false);
                            // Shading alternates per printed row, so skipped questions do not
                            // break the pattern.
                            colorindex++;
                    }
                }
            }
            // When no remark was found, only the header is left; clearing it means nothing is
            // printed.
            if (table.RowCount() == 1) table.rows.Clear();
            table.Columns[0].fixedwidth = 300;
            // The second column takes the rest of the page width: a 700-wide page gives 400.
            table.Columns[1].fixedwidth = (int)Math.Round(r.pagewidth - 300f);
            table.Render(r.g);
            table.KeepAllTogether();
        }

        public void SetData(Erfolgspotential ep) => this.ep = ep;

    }
}
