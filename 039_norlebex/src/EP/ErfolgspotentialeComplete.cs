/*
 * Renders the whole questionnaire as a printable table filled with the document's answers. Each
 * question becomes a block of rows: title, text, optional measures, the stored weighting, and
 * every answer option with the chosen one checked. SetDocument must run before RenderTable,
 * because the answers are read from the object it stores.
 */
using norlebex.Risiken;
using teldarel.data;
using teldarel.data.erfolgspotentiale;
using teldarel.data.erfolgspotentiale.definition;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Services;
using System.Drawing;
using System.Drawing.Drawing2D;
using norlebex.EP;

namespace norlebex.EP
{
    [Report("ErfolgspotentialeComplete", "ErfolgspotentialeComplete")]
    public class ErfolgspotentialeComplete : TableRenderInfo, IRenderDocument
    {
        /// <summary>
        /// Set by SetDocument; while it is still null, RenderTable throws a NullReferenceException
        /// at the first question.
        /// </summary>
        Erfolgspotential ep;
        public ErfolgspotentialeComplete()
        {
        }
        public override bool DisableCopy() => true;

        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef() { align = System.Drawing.ContentAlignment.TopLeft };
            Evdavik.ILocalizeString translate = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
            // Title row: an empty first cell keeps the caption in the wide second column.
            TableRow row = table.AddRow(); row.CopyProperties(TableStyles.Title); row.AddCell(); row.AddCell(translate["EP.Node"], false);

            var qc = EPExtension.QCDefinition;
            // Shading alternates per question, not per row: all rows of one question use
            // colors[colorindex % 2], so the third question (colorindex 2) is white again.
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

                    if (p.massnahmen != null)
                    {
                        TableRow rowM=table.AddRow(); rowM.brush = colors[colorindex % 2]; rowM.AddCell();
                        // All measures of the question go into one cell, separated by commas.
                        rowM.AddCell(string.Join(",",p.massnahmen), false);
                        
                    }


                    TableRow row1 = table.AddRow(); row1.brush = colors[colorindex % 2]; row1.AddCell();
                    int checc = ep.get_wichtung(p.nr);
                    // A filled dot marks the stored weighting 0, 1 or 2; any other stored value
                    // leaves all three dots empty.
                    var cell1 = row1.AddCell((ep.get_wichtung(p.nr) == 0 ? "  ●  " : "  ○  ") + translate["EP.Wichtung0"] + (checc== 1 ? "  ●  " : "  ○  ") + translate["EP.Wichtung1"] + ( checc== 2 ? "  ●  " : "  ○  ") + translate["EP.Wichtung2"], false); cell1.TopPadding = 5; cell1.BottomPadding = 5;

                    // answerindex counts options in catalogue order, so option k is checked
                    // exactly when the stored answer equals k.
                    int answerindex = 0;
                    foreach (var o in p.options)
                    {
                        TableRow rowR = table.AddRow(); rowR.brush = colors[colorindex % 2];
                        rowR.AddCell((TableCell)CheckedCell.Create(ep.get_antwort(p.nr) == answerindex));

                        rowR.AddCell(o.text, false);
                        answerindex += 1;
                    }
                    colorindex += 1;
                }
            }
            // Column 0 holds the marker cells and column 1 the text.
            table.Columns[0].fixedwidth = 30; table.Columns[1].fixedwidth = 500;
            table.Render(r.g);
            table.KeepAllTogether();
        }

        public void SetDocument(IDocument doc)
        {
            ep = doc.Get<Erfolgspotential>(UP.EP);
        }
    }
}
