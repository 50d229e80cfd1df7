/*
 * Renders the QuantileFinanzrating report as one table. SetDocument takes the simulation findings
 * and the document data. RenderTable then writes a title, a header with the Mw and StdAbw columns
 * and one column per requested level, a row per rating key figure and a final Finanzrating row.
 * The table is rendered once to measure widths, the widths are fixed, and it is rendered again;
 * without findings only the Simulation.Missing text appears.
 */
using System;
using System.Linq;

using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Elements.Table;
using Evdavik.Framework.Simulation;
using Evdavik.Properties;
using Evdavik.Render;
using Evdavik.Sim;
using Evdavik.Services;
using Evdavik.Infrastructure.Attributes;
using teldarel.data;
using teldarel.MJPlanung;

namespace StratNav
{
    [Report("QuantileFinanzrating", "Quantile Finanzrating")]
    public class RenderQuantileFinanzrating : Evdavik.Render.TableRenderInfo, IRenderDocument
    {
        Findings data;
        RDoc doc;

        /// <summary>
        /// A row holds the label, the mw and mabw values and one quantile per requested level, each
        /// formatted with the member's number style and the document currency. A member without a
        /// result gets one empty cell spanning the rest: 3 levels give colspan 5, so the row spans
        /// 6 columns like the title.
        /// </summary>
        void ErgLine(TableDef table, string member, bool reverse = false, bool fixed_time = false)
        {
            var row = table.AddRow();
            PropertyValueTemplate template = _GlobalTemplates.GlobalTemplates(Central.Instance).plantemplate.SourceTemplate.GetTemplate(member);

            row.AddCell(CulturePositionLabel.GetLabel(member)).align = System.Drawing.ContentAlignment.MiddleLeft;

            var erg = data.Result[member];
            INiveausRequested ninfo = _Framework.NiveausRequested(Central.Instance);
            if (erg == null)
            {
                row.AddCell().colspan = 2 + ninfo.Length;
            }
            else
            {
                Evdavik.Formatting.numberstyle style = CultureAttributes.NumberStyleFormat(template);
                row.AddCell(teldarel.common.numberformat.format(erg.mw, style, doc.currency));
                row.AddCell(teldarel.common.numberformat.format(erg.mabw, style, doc.currency));
                foreach (var Niveau in ninfo.Niveaus)
                {
                    var l = row.AddCell(teldarel.common.numberformat.format(erg.Quantilwert(Niveau), style, doc.currency));
                    if (fixed_time) l.italic = true;
                }
            }
        }
        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef();

            var translator = _CentralServices.Translator(Central.Instance);

            if (data != null)
            {
                table.align = System.Drawing.ContentAlignment.MiddleRight;
                table.Columns[0].maxwidth = 300;

                // Kopf
                var head = table.AddRow();
                head.CopyProperties(TableStyles.Title);
                INiveausRequested ninfo = _Framework.NiveausRequested(Central.Instance);
                // The title spans all 3 + n columns: the label, two value columns and n level
                // columns.
                head.AddCell(translator["QuantileFinanzrating"] + " " + doc.planungen[0].jahrgang).colspan = 3 + ninfo.Length;

                head = table.AddRow();
                head.CopyProperties(TableStyles.Header);
                head.align = System.Drawing.ContentAlignment.MiddleCenter;
                head.AddCell("");
                head.AddCell(translator["QuantileFinanzrating.Mw"]);
                head.AddCell(translator["QuantileFinanzrating.StdAbw"]);
                foreach (var Niveau in ninfo.Niveaus)
                    head.AddCell(String.Format("{0:0.#%}", Niveau));
                head.endheader = true;

                foreach (RatingKennzahl k in FinanzratingFunction.rconstants.fkr().kennzahlen)
                    ErgLine(table, k.member, k.aufsteigend);
                ErgLine(table, "Finanzrating", true);
                
                TableStyles.DefaultTableFrame(table);

                // This first pass fills realwidth for each column, which the width fixing below
                // reads.
                table.Render(r.g);

                // und Erweiterungen fuer die Spaltenbreiten
                int maxwith = 0;
                // Columns 1 and 2 both take the wider of their measured widths, so 60 and 72 give
                // 72 for each.
                table.Columns[1].fixedwidth = Math.Max(table.Columns[1].realwidth, table.Columns[2].realwidth);
                table.Columns[2].fixedwidth = table.Columns[1].fixedwidth;

                int nofNiveaus = _Framework.NiveausRequested(Central.Instance).Length;
                // Level columns are at indexes 3 to 2 + n.
                for (int i = 3; i < 3 + nofNiveaus; i++)
                    maxwith = Math.Max(maxwith, table.Columns[i].realwidth);
                // Every level column gets the widest level width, so all quantile columns line up.
                for (int i = 3; i < 3 + nofNiveaus; i++)
                    table.Columns[i].fixedwidth = maxwith;

                table.KeepAllTogether(); // dazu duerfen keine fixedwidth Parameter gesetzt sein, die mehr als 100% des Platzes einnehmen
                table.Render(r.g);
            }
            else
            {
                table.align = System.Drawing.ContentAlignment.MiddleCenter;
                var mis = table.AddRow();
                mis.AddCell(translator["Simulation.Missing"]);
                // The notice column fills the page width less 5, so a width of 600.4 gives 595.
                table.Columns[0].fixedwidth = (int)Math.Round(r.pagewidth - 5);
                table.Render(r.g);
            }
        }

        public void SetData(Findings data, RDoc doc)
        {
            this.data = data;
            this.doc = doc;
        }
        public void SetDocument(IDocument doc)
        {
            SetData(_AggrServicesExtension.Findings(doc), new RDoc(doc));
        }
    }
}
