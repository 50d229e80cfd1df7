/*
 * Renders the insurance records of a document as a landscape table report. SetDocument has to run
 * before RenderTable, as it supplies both the record list and the currency used for amounts.
 * RenderTable builds nine columns: a title row, a header row, then for each category a coloured
 * group row and one row per record, with remarks on an extra row, and finally the sum of premiums.
 * With no records, a single centred notice fills the page width instead.
 */
using System;
using System.Drawing;
using Evdavik.Documents;
using Evdavik.Render;
using static Evdavik.Central;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Elements.Table;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Services;

namespace norlebex.Risiken.Versicherung
{
    [ReportAttribute("Versicherungen", "Versicherungen")]
    public class RenderVersicherungen : TableRenderInfo, IRenderDocument
    {
        public RenderVersicherungen()
            : base()
        {
            Landscape = true;
        }

        teldarel.data.Versicherungen data;
        RDoc unt;

        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef();
            ILocalizeString ils = Central.Instance.Translator();

            if (data.items.Length == 0)
            {
                table.align = System.Drawing.ContentAlignment.MiddleCenter;
                table.AddRow().AddCell(ils["Vers.Empty"]);
                // The lone column is fixed to the rounded page width minus 5, so a page width of
                // 800.4 gives 795.
                table.Columns[0].fixedwidth = Convert.ToInt32(Math.Round(r.pagewidth - 5));
                table.Render(r.g);
                return;
            }

            TableRow row = table.AddRow(new TableRow());
            row.CopyProperties(TableStyles.Title);
            // The span of 9 matches the nine header cells below.
            row.AddCell(ils["Vers.Report"]).colspan = 9;

            row = table.AddRow();
            row.CopyProperties(TableStyles.Header);
            row.AddCell(ils["Vers.Police"]);
            row.AddCell(ils["Vers.Company"]);
            row.AddCell(ils["Vers.Nr"]);
            row.AddCell(ils["Vers.Deckungssumme.Report"]);
            row.AddCell(ils["Vers.Max.Report"]);
            row.AddCell(ils["Vers.Selbstbehalt"]);
            row.AddCell(ils["Vers.Begin"]);
            row.AddCell(ils["Vers.Ende"]);
            row.AddCell(ils["Vers.Praemie"]);

            var kategorien = VersicherungExtension.versicherungskategorien;
            double summe = 0;

            for (int i = 0; i < kategorien.items.Length; i++)
            {
                // Categories are walked in the order of the category list, and records are fetched
                // by each category's index; a category with no records gets no group row.
                var vliste = data.kategorie(kategorien.items[i].index);
                if (vliste.Count > 0)
                {
                    row = table.AddRow();
                    row.textcolor = Color.DarkBlue;
                    row.bold = true;
                    row.AddCell(kategorien.items[i].name).colspan = 9;

                    for (int j = 0; j < vliste.Count; j++)
                    {
                        row = table.AddRow();
                        teldarel.data.Versicherung vers = vliste[j];
                        row.AddCell(vers.police);
                        row.AddCell(vers.gesellschaft);
                        row.AddCell(vers.scheinnr);
                        row.AddCell(unt.currency.Format(vers.DeckungssummeSng)).align = ContentAlignment.MiddleRight;
                        row.AddCell(unt.currency.Format(vers.HoechstentschaedigungSng)).align = ContentAlignment.MiddleRight;
                        row.AddCell(unt.currency.Format(vers.SelbstbehaltSng)).align = ContentAlignment.MiddleRight;
                        // Dates of 0 ticks leave the cell blank; these are the same dates the edit
                        // line shows as today.
                        if (vers.beginn.Ticks == 0) { row.AddCell(); } else { row.AddCell(vers.beginn.ToString()); }
                        if (vers.ende.Ticks == 0) { row.AddCell(); } else { row.AddCell(vers.ende.ToString()); }
                        // Only records with a non-empty premium text add to the sum, so premiums
                        // of 100 and 250 plus one empty premium give 350, with the third cell left
                        // blank.
                        if (string.IsNullOrEmpty(vers.praemie))
                        {
                            row.AddCell();
                        }
                        else
                        {
                            row.AddCell(unt.currency.Format(vers.praemieSng)).align = ContentAlignment.MiddleRight;
                            summe += vers.praemieSng;
                        }
                        if (!string.IsNullOrEmpty(vers.besonderheiten))
                        {
                            row = table.AddRow();
                            // An empty first cell and a span of 8 place the remarks under the
                            // other eight columns.
                            row.AddCell();
                            row.AddCell(vers.besonderheiten).colspan = 8;
                        }
                    }
                }
            }

            row = table.AddRow();
            row.bold = true;
            // The label spans the first eight columns, so the sum lands in the premium column.
            row.AddCell(ils["Vers.Summe"]).colspan = 8;
            row.AddCell(unt.currency.Format(summe)).align = ContentAlignment.MiddleRight;

            // Width caps apply to the policy and insurer columns only.
            table.Columns[0].maxwidth = 200;
            table.Columns[1].maxwidth = 300;

            TableStyles.DefaultTableFrame(table);
            table.Render(r.g);
            table.usefullwidth(r.g, Convert.ToInt32(Math.Round(r.pagewidth)));
        }

        public void SetDocument(Evdavik.Documents.IDocument doc)
        {
            unt = new RDoc(doc);
            data = doc.Versicherungen();
        }
    }
}
