/*
 * Renders the cost structure report, which compares the latest actual statement, the first
 * planning and, when available, a branch benchmark. RenderTable looks up the benchmark through the
 * company size and branch index and then builds the table: a title, two header rows, the
 * adjustment hint, five cost ratios per revenue, and eight rating ratios through ErgLine. The
 * benchmark column appears only when a benchmark is found, so the width is four columns with one
 * and three without. SetData or SetDocument must supply the RDoc before rendering.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using Evdavik.Render;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Algebra;
using Evdavik.Fluctuation;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Controls;
using Evdavik.Basics;
using Evdavik;
using Evdavik.BaseCtrl;
using teldarel.data;
using Evdavik.Infrastructure;
using teldarel.MJPlanung;
using Evdavik.Compiler;
using Evdavik.Formatting;
using Evdavik.Properties;
using Evdavik.Services;
using norlebex.Unternehmen;

namespace norlebex.uprofil
{
    [Report("Kostenstruktur", "Kostenstruktur")]
    public class RenderKostenstruktur : TableRenderInfo, IRenderDocument
    {
        private RDoc doc;

        /// <summary>
        /// Adds one ratio row with the label from the source template's default language attribute,
        /// the actual value read through the template accessor, the first planning's value, and the
        /// benchmark cell.
        /// </summary>
        public void ErgLine(string member, Branchenkennzahl b, Jahresabschluss j)
        {
            var row = table.AddRow();
            row.align = ContentAlignment.TopRight;
            var property = j.Template.GetTemplate(member);
            var pt = j.Template.SourceTemplate.GetTemplate(member);
            row.AddCell(pt.GetAttribute<string>(GeneralOptions.CurrentInstance.defaultLangAttribute)).align = ContentAlignment.TopLeft;

            // Percent-styled members print as percentages, so 0.1234 gives about 12.34 %, while
            // other members use plain grouping, so 1234.5 gives 1,234.5 in an English culture.
            var fmt = pt.NumberStyleFormat() == numberstyle.Percent ? "{0:#,##0.##%}" : "{0:#,##0.##}";
            row.AddCell(string.Format(fmt, property.GetAccessor().get_Value(j)));
            row.AddCell(string.Format(fmt, doc.planungen[0][member]));
            // Without a benchmark no fourth cell is added, matching the three-column header. When
            // a benchmark exists but lacks the member, an empty cell keeps the column count at
            // four.
            if(b != null)
            {
                var pr = b.Template.GetTemplate(member);
                if(pr != null)
                    row.AddCell(string.Format(fmt, b[member]));
                else
                    row.AddCell();
            }
        }

        public override void RenderTable(RenderLayoutArgs r)
        {
            // The doc is set only through SetData or SetDocument, so rendering before either call
            // throws.
            if (doc == null)
                throw new ArgumentNullException("RenderBranchenvergleich-data");

            Branchenkennzahl kennzahlen = null;
            var allg = doc.doc.Get(UP.Allgemeines);
            // The benchmark is null when no size class matches; the branch lookup then never runs.
            var groesse = AllgExtension.bkz.groesse(allg.groesse);
            if (groesse != null)
                kennzahlen = groesse.branche(allg.branchenindex);

            Jahresabschluss j = doc.Jahresabschluesse.letzter();
            var planung = doc.planungen[0];

            table = new TableDef { align = ContentAlignment.TopRight };

            TableRow row = table.AddRow(new TableRow());
            row.CopyProperties(TableStyles.Title);
            var tr = Central.Instance.Translator();
            // The same colspan is used for the title, the adjustment hint and the section label,
            // so those rows span the full width in both layouts.
            int colspan = kennzahlen != null ? 4 : 3;
            row.AddCell(tr["KS.Title"]).colspan = colspan;

            row = table.AddRow(new TableRow());
            row.CopyProperties(TableStyles.Header);

            row.AddCell(tr["KS.Kennzahl"]);
            row.AddCell(tr["KS.Firma"]);
            // Both company columns share the KS.Firma label; the next header row tells them apart
            // as Ist and Plan.
            row.AddCell(tr["KS.Firma"]);
            if (kennzahlen != null)
                row.AddCell(tr["KS.Benchmark"]);

            row = table.AddRow(new TableRow());
            row.CopyProperties(TableStyles.Header);
            row.AddCell();
            row.AddCell(tr["KS.Ist"] + " " + j.bezeichnung);
            row.AddCell(tr["KS.Plan"] + " " + (planung.bezeichnung));
            if (kennzahlen != null)
                row.AddCell(groesse.name);

            // The adjustment flag is read from the first actual statement's manager parameters.
            RenderJahresabschluesse.AddBereinigungHinweis(doc.Jahresabschluesse[0].JAManager.param.ItemObject<bool>("BereinigungIMM"), table, colspan);

            row = table.AddRow();
            row.align = ContentAlignment.MiddleLeft;
            row.AddCell(tr["KS.Umsatzanteile"]).colspan = colspan;

            // The five cost rows always use percent format, regardless of template number style.
            row = table.AddRow();
            row.AddCell("    " + tr["KS.Material"]).align = ContentAlignment.TopLeft;
            row.AddCell(String.Format("{0:#,##0.##%}", j.MaterialProUmsatz));
            row.AddCell(String.Format("{0:#,##0.##%}", planung.MaterialProUmsatz));
            if (kennzahlen != null)
                row.AddCell(String.Format("{0:#,##0.##%}", kennzahlen.Material));

            row = table.AddRow();
            row.AddCell("    " + tr["KS.Personal"]).align = ContentAlignment.TopLeft;
            row.AddCell(String.Format("{0:#,##0.##%}", j.PersonalkostenProUmsatz));
            row.AddCell(String.Format("{0:#,##0.##%}", planung.PersonalkostenProUmsatz));
            if (kennzahlen != null)
                row.AddCell(String.Format("{0:#,##0.##%}", kennzahlen.Personal));

            row = table.AddRow();
            row.AddCell("    " + tr["KS.AfA"]).align = ContentAlignment.TopLeft;
            row.AddCell(String.Format("{0:#,##0.##%}", j.AfaProUmsatz));
            row.AddCell(String.Format("{0:#,##0.##%}", planung.AfaProUmsatz));
            if (kennzahlen != null)
                row.AddCell(String.Format("{0:#,##0.##%}", kennzahlen.AfA));

            row = table.AddRow();
            row.AddCell("    " + tr["KS.sonst"]).align = ContentAlignment.TopLeft;
            row.AddCell(String.Format("{0:#,##0.##%}", j.SonstigeKostenProUmsatz));
            row.AddCell(String.Format("{0:#,##0.##%}", planung.SonstigeKostenProUmsatz));
            if (kennzahlen != null)
                row.AddCell(String.Format("{0:#,##0.##%}", kennzahlen.sonstigeKosten));


            row = table.AddRow();
            row.AddCell("    " + tr["KS.Zinsen"]).align = ContentAlignment.TopLeft;
            row.AddCell(String.Format("{0:#,##0.##%}", j.ZinsProUmsatz));
            row.AddCell(String.Format("{0:#,##0.##%}", planung.ZinsProUmsatz));
            if (kennzahlen != null)
                row.AddCell(String.Format("{0:#,##0.##%}", kennzahlen.Zinsen));

            // Each ErgLine call adds one row; the member names are looked up in the statement
            // template and in the benchmark template.
            ErgLine("eigenkapitalquotewirtschaftlichbereinigt", kennzahlen, j);
            ErgLine("dynamischerVerschuldungsgrad_a", kennzahlen, j);
            ErgLine("Zinsdeckungsquote", kennzahlen, j);
            ErgLine("EBITMarge", kennzahlen, j);
            ErgLine("KapitalRueckflussquoteBereinigt", kennzahlen, j);
            ErgLine("GKR_ROCE", kennzahlen, j);
            ErgLine("QuickRatio", kennzahlen, j);
            ErgLine("VerbindlichkeitenRueckflussquote", kennzahlen, j);

            TableStyles.DefaultTableFrame(table);
            // Keeps the whole table together.
            table.KeepAllTogether();
            table.Render(r.g);
        }

        public void SetData(RDoc doc)
        {
            this.doc = doc;
        }

        public void SetDocument(IDocument doc)
        {
            SetData(new RDoc(doc));
        }
    }
}
