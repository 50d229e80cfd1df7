/*
 * Renders the same questionnaire layout as ErfolgspotentialeComplete, but blank. Every weighting
 * marker is empty and every option gets an unchecked cell, so no document data is read.
 * SetDocument exists only for the render interface and ignores its argument.
 */
using norlebex.Risiken;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Services;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace norlebex.EP
{
    [Report("ErfolgspotentialeEmpty", "ErfolgspotentialeEmpty")]
    public class ErfolgspotentialeEmpty : TableRenderInfo, IRenderDocument
    {
        public ErfolgspotentialeEmpty()
        {
        }
        public override bool DisableCopy() => true;

        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef() { align = System.Drawing.ContentAlignment.TopLeft };
            Evdavik.ILocalizeString translate = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
            // Title row with the caption in the second column, matching the filled-in report.
            TableRow row = table.AddRow(); row.CopyProperties(TableStyles.Title); row.AddCell(); row.AddCell(translate["EP.Node"], false);

            var qc = EPExtension.QCDefinition;
            // Shading alternates per question: every row of one question uses colors[colorindex %
            // 2].
            Brush[] colors = new Brush[] { Brushes.White, Brushes.LightGray };
            int colorindex = 0;
            Ball ballb = new Ball(Color.LightBlue, Color.Blue);
            foreach (var perspektive in qc.perspektiven)
            {
                foreach (var p in perspektive.fragen)
                {
                    TableRow row0 = table.AddRow(); row0.brush = colors[colorindex % 2]; row0.AddCell();
                    var cell0 = row0.AddCell(p.titel, false);
                    cell0.bold = true;


                    TableRow row00 = table.AddRow(); row00.brush = colors[colorindex % 2]; row00.AddCell();
                    row00.AddCell(p.text, false);

                    // The measures row appears only when the question lists measures.
                    if (p.massnahmen != null)
                    {
                        TableRow rowM = table.AddRow(); rowM.brush = colors[colorindex % 2]; rowM.AddCell();
                        rowM.AddCell(string.Join(",", p.massnahmen), false);

                    }


                    TableRow row1 = table.AddRow(); row1.brush = colors[colorindex % 2]; row1.AddCell();
                    // The three weighting markers are always empty, whatever the document holds.
                    var cell1 = row1.AddCell("  ○  " + translate["EP.Wichtung0"] + "  ○  " + translate["EP.Wichtung1"] + "  ○  " + translate["EP.Wichtung2"], false); cell1.TopPadding = 5; cell1.BottomPadding = 5;

                    // One unchecked row per option, in catalogue order.
                    foreach (var o in p.options)
                    {
                        TableRow rowR = table.AddRow(); rowR.brush = colors[colorindex % 2]; rowR.AddCell((TableCell)(new UncheckedCell()));

                        rowR.AddCell(o.text, false);
                    }
                    colorindex += 1;
                }
            }
            // Same widths as the filled-in report: a narrow marker column and a 500-wide text
            // column.
            table.Columns[0].fixedwidth = 30; table.Columns[1].fixedwidth = 500;
            table.Render(r.g);
            table.KeepAllTogether();
        }

        public void SetDocument(IDocument doc)
        {
        }
    }
}
