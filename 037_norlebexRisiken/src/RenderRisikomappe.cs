/*
 * Lays out one risk as a two-column table. The order is title, overview, an optional evaluation
 * with scenarios and impact positions, monitoring, and then one block for each preventive and
 * reactive measure. Data arrives through the three-argument constructor or SetData, and
 * RenderTable must run afterwards because it creates the inherited table that every helper appends
 * to. Section headers carry the risk as their link, and their click handlers call OnActivate with
 * a section index. Scenario labels live in a static list shared by all instances, which only ever
 * grows.
 */
using norlebex.Risiken.data;
using Microsoft.VisualBasic.CompilerServices;
using teldarel.common;
using teldarel.data;
using Evdavik;
// using Evdavik.Actions;
using Evdavik.Aggr;
using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.Elements.Table;
// using Evdavik.Invariant;
using Evdavik.Render;
// using Evdavik.Reporting;
using Evdavik.Services;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
// using static Evdavik.Logging.CoreLoggingComponents;

namespace norlebex.Risiken
{
    public class RenderRisikoMappe : TableRenderInfo, IRenderDocument
    {
        /// <summary>
        /// The risk being laid out; RenderTable throws ArgumentNullException while it is still
        /// null.
        /// </summary>
        private Risiko _data;
        /// <summary>
        /// Supplies the currency for costs and scenario distributions and the document passed to
        /// Risikorelevanz.
        /// </summary>
        private RDoc _unt;

        /// <summary>
        /// Optional; when null, scenarios are sorted descending.
        /// </summary>
        private Risikoinventar _risikoinventar;

        public RenderRisikoMappe() : base()
        {
            // A page break is forced before the folder unless the collaterisk print option is set.
            this.ForcePageBreakBefore = !PrintOptions.CurrentInstance.collaterisk;
        }

        public RenderRisikoMappe(Risiko data, RDoc unt, Risikoinventar risikoinventar) : this()
        {
            this.ForcePageBreakBefore = !PrintOptions.CurrentInstance.collaterisk;
            _data = data;
            _unt = unt;
            _risikoinventar = risikoinventar;
        }

        /// <summary>
        /// A zero Ticks value is DateTime.MinValue, the unset default, and yields an empty string
        /// so RenderLine can drop the row when empty lines are suppressed.
        /// </summary>
        public string EmptyDate(System.DateTime d)
        {
            if (d.Ticks == 0L)
            {
                return String.Empty;
            }
            return d.ToShortDateString();
        }

        /// <summary>
        /// Each handler casts the header cell's link back to the Risiko and passes a fixed section
        /// index: 0 for overview, 2 for evaluation and impact, 3 for monitoring, 4 for preventive
        /// and 5 for reactive measures.
        /// </summary>
        protected void OnRiskClicked0(object link)
        {
            ((Risiko)link).OnActivate(0);
        }

        protected void OnRiskClicked1(object link)
        {
            ((Risiko)link).OnActivate(1);
        }

        protected void OnRiskClicked2(object link)
        {
            ((Risiko)link).OnActivate(2);
        }

        protected void OnRiskClicked3(object link)
        {
            ((Risiko)link).OnActivate(3);
        }

        protected void OnRiskClicked4(object link)
        {
            ((Risiko)link).OnActivate(4);
        }

        protected void OnRiskClicked5(object link)
        {
            ((Risiko)link).OnActivate(5);
        }

        /// <summary>
        /// Null content is treated as empty and trimmed, so whitespace-only text counts as empty. A
        /// row is added only when content remains or the noemptylines option is off.
        /// </summary>
        private void RenderLine(TableDef table, string name, string content, bool keeptogether = true)
        {
            if (null == content)
            {
                content = String.Empty;
            }

            content = content.Trim();
            if (content.Length > 0 | !GeneralOptions.CurrentInstance.noemptylines)
            {
                TableRow row = table.AddRow();
                row.AddCell(name, false);
                row.AddCell(content, false);
            }

            // The flag goes to the last row of the table, whether or not a row was just added.
            // When the line is skipped it lands on the row before it, such as the section header.
            table.rows[table.RowCount() - 1].keeptogether = keeptogether;
        }

        public override void RenderTable(RenderLayoutArgs r)
        {
            if (_data == null)
            {
                throw new ArgumentNullException("RenderRisikomappe-data");
            }

            TableRow row;
            ILocalizeString t = _CentralServices.Translator(Central.Instance);
            table = new TableDef();
            table.align = ContentAlignment.TopLeft;
            // Pages narrower than 400 are split evenly: a width of 300 gives two columns of 150.
            // Wider pages get a fixed 200 label column, and the rest minus 5 goes to content, so
            // 800 gives 200 and 595.
            if (r.pagewidth < 400f)
            {
                table.Columns[0].fixedwidth = (int)Math.Round(r.pagewidth / 2f);
                table.Columns[1].fixedwidth = (int)Math.Round(r.pagewidth / 2f);
            }
            else
            {
                table.Columns[0].fixedwidth = 200;
                table.Columns[1].fixedwidth = (int)Math.Round(r.pagewidth - 205f);
            }

            row = table.AddRow();
            row.CopyProperties(TableStyles.Title);
            // The title spans both columns.
            row.AddCell(_data.bezeichnung(), false).colspan = 2;
            row.keeptogether = true;

            // Übersicht
            row = table.AddRow();
            row.CopyProperties(TableStyles.Header);
            TableCell risiko1 = new TableCell(t["Mappe.Uebersicht"], false);
            risiko1.link = _data;
            risiko1.Clicked += new TableCell.ClickedHandler(OnRiskClicked0);
            row.AddCell(risiko1).colspan = 2;
            row.keeptogether = true;
            RenderLine(table, t["Id.Beauftragter"], _data.owner, true);
            _RIServicesExtension.Risikorelevanz(_unt.doc);
            RenderLine(table, t["Relevanz.Relevanz"], _data.Relevanz.ToString(), true); // Relevanz
            RenderLine(table, t["Id.Kategorie"], _RIServicesExtension.RisikoKategorien(_CentralServices.Catalog(Central.Instance)).d_Kategorie(_data.cat), true); // Kategorie
            RenderLine(table, t["Id.Datum"], _data.erfassungsdatum.ToString(), true);
            RenderLine(table, t["Id.Risiko.AllgemeineBeschreibung"], _data.Risikobeschreibung, true);
            RenderLine(table, t["Id.Risiko.Einflussfaktoren"], _data.RisikoEinflussfaktoren, true);
            RenderLine(table, t["Id.Risiko.IndividuelleBeschreibung"], _data.RisikoIndividuelleBeschreibung, true);
            RenderLine(table, t["Id.Risiko.Wechselwirkungen"], _data.RisikoWechselwirkungen, true);
            // This last overview line is not kept together, which allows a page break after the
            // section.
            RenderLine(table, t["Ueb.Handhabung"], _data.HandhabungsText(), false);

            // Bewertung
            if (_data.HatSchaedenText())
            {
                // The evaluation section appears only when the risk reports scenario text.
                row = table.AddRow();
                row.CopyProperties(TableStyles.Header);
                TableCell risiko2 = new TableCell(t["Mappe.Bewertung"], false);
                risiko2.link = _data;
                risiko2.Clicked += new TableCell.ClickedHandler(OnRiskClicked2);
                row.AddCell(risiko2).colspan = 2;
                row.keeptogether = true;
                // The first note is shown for every handling mode except MaximumOnly.
                if (_data.Handling != teldarel.data.Risiko.SzenarioHandling.MaximumOnly)
                {
                    row = table.AddRow();
                    row.AddCell(t["Mappe.Bewertung.comment1"], false).colspan = 2;
                    row.keeptogether = true;
                }
                if (_data.DoNotUse)
                {
                    row = table.AddRow();
                    row.AddCell(t["Mappe.Bewertung.comment2"], false).colspan = 2;
                    row.keeptogether = true;
                }

                // Frames whichever row came last: the header, the first note or the second note.
                row.BottomFrame = Pens.DarkBlue;

                // Appends one block per scenario to the shared table, in sorted order.
                RenderSortedSchaeden();

                // Risikowirkung
                row = table.AddRow();
                row.CopyProperties(TableStyles.Header);
                TableCell risiko3 = new TableCell(t["Mappe.RisikowirkungAuf"], false);
                risiko3.link = _data;
                // The impact header reuses section index 2, the same as the evaluation header.
                risiko3.Clicked += new TableCell.ClickedHandler(OnRiskClicked2);
                row.AddCell(risiko3).colspan = 2;
                row.keeptogether = true;
                RenderWirkungsposition();
            }

            // With the VR option, a label row is added whose second cell stays empty.
            if (SimOptions.RisikoOptions().VR)
            {
                row = table.AddRow();
                row.AddCell("Risikopositionen", false);
                row.AddCell();
            }


            // Überwachung
            TableRow ueb_row;
            row = table.AddRow();
            row.CopyProperties(TableStyles.Header);
            TableCell risiko4 = new TableCell(t["Mappe.Ueberwachung"], false);
            risiko4.link = _data;
            risiko4.Clicked += new TableCell.ClickedHandler(OnRiskClicked3);
            row.AddCell(risiko4).colspan = 2;
            row.keeptogether = true;
            // The header row is kept so the section can be removed when none of its lines were
            // emitted.
            ueb_row = row;
            RenderLine(table, t["Mappe.Ueb.Durch"], _data.bewertung, true);
            RenderLine(table, t["Mappe.Ueb.Pruefung"], _data.pruefung, true);
            RenderLine(table, t["Mappe.Ueb.Zyklus"], _data.ZyklusText(), true);
            RenderLine(table, t["Mappe.Ueb.Datum"], _data.last.Ticks == 0L ? String.Empty : _data.last.ToShortDateString(), true);
            RenderLine(table, t["Mappe.Ueb.Messgroesse"], _data.messgroesse, true);
            RenderLine(table, t["Ueb.Dokumentation"], _data.dokumentation, false);
            // If every monitoring line was skipped, the header is still the last row, and it is
            // deleted so no empty section is printed.
            if ((table.rows[table.RowCount() - 1] == ueb_row))
            {
                table.DeleteRow(table.RowCount() - 1);
            }

            // präventive Massnahmen
            if ((_data.praeventiv != null && _data.praeventiv.count > 0))
            {
                // Measures are numbered from 1 in list order.
                for (var i = 0; i <= _data.praeventiv.count - 1; i++)
                {
                    RowPraeventiv(table, i + 1, _data.praeventiv[i]);
                }
            }

            if ((_data.reaktiv != null && _data.reaktiv.count > 0))
            {
                for (var i = 0; i <= _data.reaktiv.count - 1; i++)
                {
                    RowReaktiv(table, i + 1, _data.reaktiv[i]);
                }
            }

            TableStyles.DefaultTableFrame(table);
            table.TopPadding = 1;
            table.BottomPadding = 1;
            // Each column is capped at half the page width before rendering, then usefullwidth
            // fits the table to the full width.
            table.Columns[0].maxwidth = (int)Math.Round(r.pagewidth / 2f);
            table.Columns[1].maxwidth = (int)Math.Round(r.pagewidth / 2f);
            table.Render(r.g);
            // Wenn zu lange spaltenzahl muss man die Breite durch Formatierung reduzieren.
            table.usefullwidth(r.g, (int)Math.Round(r.pagewidth));
        }

        /// <summary>
        /// Adds a header of the form "translated label + number", followed by one line per field.
        /// The final line is not kept together, so a page may break between measures.
        /// </summary>
        public void RowPraeventiv(TableDef table, int nr, PraeventiveMassnahme m)
        {
            ILocalizeString t = _CentralServices.Translator(Central.Instance);
            TableRow row;
            row = table.AddRow();
            row.CopyProperties(TableStyles.Header);
            row.align = ContentAlignment.TopLeft;
            TableCell praeventive = new TableCell(
                    string.Format("{1} {0}", nr, t["Massnahmen.Praeventiv"]), false);
            praeventive.link = _data;
            praeventive.Clicked += new TableCell.ClickedHandler(OnRiskClicked4);
            row.AddCell(praeventive).colspan = 2;
            row.keeptogether = true;
            RenderLine(table, t["Massnahmen.Bezeichnung"], m.bezeichnung, true);
            RenderLine(table, t["Massnahmen.Zielsetzung"], m.zielsetzung, true);
            RenderLine(table, t["Massnahmen.Art.Report"], m.arttext(), true);
            RenderLine(table, t["Massnahmen.Status"], m.statustext(false), true);
            RenderLine(table, t["Massnahmen.Wirkungsweise"], m.wirkungsweisetext(false), true);
            RenderLine(table, t["Massnahmen.Beschreibung"], m.wechselwirkungen, true);
            string einfuehrungskosten = string.Empty;
            // The cost text is parsed with NumberStyles.Any in the current culture. An empty or
            // unparseable value leaves the cost blank, so that row can be dropped. Parsed values
            // are formatted as whole numbers in the document currency.
            if (m.Einfuehrungskosten != "" && Double.TryParse(m.Einfuehrungskosten, System.Globalization.NumberStyles.Any, null, out var x))
            {
                einfuehrungskosten = numberformat.format(x, Evdavik.Formatting.numberstyle.ganze, _unt.currency);
            }
            RenderLine(table, t["Massnahmen.Kosten"], einfuehrungskosten, true);
            RenderLine(table, t["Massnahmen.Freigegeben"] + " " + t["Massnahmen.durch"], m.Freigegeben_durch, true);
            RenderLine(table, t["Massnahmen.Freigegeben"] + " " + t["Massnahmen.am"], EmptyDate(m.Freigegeben_am), true);
            RenderLine(table, t["Massnahmen.Durchfuehrung"] + " " + t["Massnahmen.Beginn"], EmptyDate(m.Durchfuehrung_Begin), true);
            RenderLine(table, t["Massnahmen.Durchfuehrung"] + " " + t["Massnahmen.Ende"], EmptyDate(m.Durchfuehrung_Ende), true);
            RenderLine(table, t["Massnahmen.Durchfuehrung"] + " " + t["Massnahmen.durch"], m.Durchfuehrung_Durch, true);
            RenderLine(table, t["Massnahmen.Einsatzfaehigkeit"], EmptyDate(m.Feststellung_am), true);
            RenderLine(table, t["Massnahmen.Einsatzfaehigkeit"] + " " + t["Massnahmen.durch"], m.Feststellung_durch, false);
        }

        /// <summary>
        /// Has the same structure as RowPraeventiv, but shows the reaction target instead of the
        /// mode of action and has no execution dates.
        /// </summary>
        public void RowReaktiv(TableDef table, int nr, ReaktiveMassnahme m)
        {
            ILocalizeString t = _CentralServices.Translator(Central.Instance);
            TableRow row;
            row = table.AddRow();
            row.CopyProperties(TableStyles.Header);
            row.align = ContentAlignment.TopLeft;
            TableCell reaktive = new TableCell(
                    string.Format("{1} {0}", nr, t["Massnahmen.Reaktiv"]), false);
            reaktive.link = _data;
            reaktive.Clicked += new TableCell.ClickedHandler(OnRiskClicked5);

            row.AddCell(reaktive).colspan = 2;
            row.keeptogether = true;
            RenderLine(table, t["Massnahmen.Bezeichnung"], m.bezeichnung, true);
            RenderLine(table, t["Massnahmen.Zielsetzung"], m.zielsetzung, true);
            RenderLine(table, t["Massnahmen.Art.Report"], m.arttext(), true);
            RenderLine(table, t["Massnahmen.Status"], m.statustext(false), true);
            RenderLine(table, t["Massnahmen.Reaktion"], m.ReaktionAuftext(), true);
            RenderLine(table, t["Massnahmen.Beschreibung"], m.wechselwirkungen, true);
            string einfuehrungskosten = string.Empty;
            // Parsed and formatted the same way as for preventive measures.
            if (m.Einfuehrungskosten != "" && Double.TryParse(m.Einfuehrungskosten, System.Globalization.NumberStyles.Any, null, out var x))
            {
                einfuehrungskosten = numberformat.format(x, Evdavik.Formatting.numberstyle.ganze, _unt.currency);
            }
            RenderLine(table, t["Massnahmen.Kosten"], einfuehrungskosten, true);
            RenderLine(table, t["Massnahmen.Freigegeben"] + " " + t["Massnahmen.durch"], m.Freigegeben_durch, true);
            RenderLine(table, t["Massnahmen.Freigegeben"] + " " + t["Massnahmen.am"], EmptyDate(m.Freigegeben_am), true);
            RenderLine(table, t["Massnahmen.Einsatzfaehigkeit"], EmptyDate(m.Feststellung_am), true);
            RenderLine(table, t["Massnahmen.Einsatzfaehigkeit"] + " " + t["Massnahmen.durch"], m.Feststellung_durch, false);
        }

        /// <summary>
        /// Writes a block for the scenario at index only when it has a non-blank description or
        /// non-empty distribution parameters; otherwise nothing is added.
        /// </summary>
        public void RowSchaden(TableDef table, string name, int index, bool keeptogether = true)
        {
            Schaden sz = _data.schaeden[index];
            ILocalizeString t = _CentralServices.Translator(Central.Instance);
            bool hat_beschreibung = !string.IsNullOrEmpty(sz.beschreibung?.Trim());
            bool hat_parameter = !sz.VerteilungsParameter.IsEmpty();

            if ((hat_beschreibung | hat_parameter))
            {
                TableRow row = table.AddRow();
                row.keeptogether = false;
                row.AddCell(name, false).colspan = 2;
                row.bold = true;
                if (hat_parameter)
                {
                    TableRow frequ_row = table.AddRow();
                    frequ_row.keeptogether = true;
                    frequ_row.AddCell(t["Szenario.Eintrittswahrscheinlichkeit"], false);
                    // The format receives the reciprocal and the frequency itself: a haeufigkeit
                    // of 4 passes 0.25 and 4. With 0, double division yields infinity rather than
                    // throwing.
                    frequ_row.AddCell(string.Format(t["Szenario.Wahrscheinlichkeit"], 1d / sz.haeufigkeit, sz.haeufigkeit), false);
                }
                if (hat_beschreibung)
                {
                    TableRow desc_row = table.AddRow();
                    desc_row.keeptogether = true;
                    desc_row.AddCell(sz.beschreibung, false).colspan = 2;
                }

                TableRow wktPos_row = table.AddRow();
                wktPos_row.keeptogether = true;
                wktPos_row.AddCell(t["Szenario.WktPositiv"], false);
                // Formatted with "0.#%", so 0.125 prints as 12.5% using the current culture's
                // separator.
                wktPos_row.AddCell(sz.WktPositive.ToString("0.#%"), false);

                TableRow param_row = table.AddRow();
                param_row.keeptogether = true;
                param_row.AddCell(t["Szenario.Verteilung"], false);
                param_row.AddCell(sz.VerteilungsParameter.Description(_unt.currency), false);
                // The caller's value overrides the true set just above; only the last scenario
                // passes false.
                param_row.keeptogether = keeptogether;
                param_row.BottomFrame = Pens.DarkBlue;
            }
        }
        /// <summary>
        /// Used with the parameterless constructor; it must be called before RenderTable.
        /// </summary>
        public void SetData(Risiko data, RDoc unt, Risikoinventar risikoinventar)
        {
            _data = data;
            _unt = unt;

            _risikoinventar = risikoinventar;
        }

        public void SetDocument(IDocument doc)
        {
        }

        static List<string> Labels = null;  // static, lebt vom Risikoinventar !!
        /// <summary>
        /// Expects at least one scenario: with none, j below is -1 and the indexing fails. Sorting
        /// affects only the copied label array and the risk's scenario list, never the shared label
        /// list.
        /// </summary>
        private void RenderSortedSchaeden()
        {
            ILocalizeString s = _CentralServices.Translator(Central.Instance);
            int n = _data.schaeden.Count;  //Anzahl der Szenarien

            //Labels erzeugen
            if (Labels == null)
            {
                Labels = new List<string>() { s["Sz.Small"], s["Sz.Middle"], s["Sz.Big"]};
            }
            // Each additional label appends the number Labels.Count - 2. The fourth label gets 1
            // and the fifth gets 2, and labels built once are reused by later risks.
            while (Labels.Count < n)
            {
                Labels.Add(s["Sz.ZusRisikoszenrio"] + (Labels.Count - 2).ToString("0"));
            }
            // Takes only as many labels as this risk has scenarios.
            string[] Labels2 = Labels.Take(n).ToArray();

            // Sortieren nach erzeugten Labels:

            // scenarioSorting: fest für alle Risiken im Risikoinventar
            SortOrder so = _risikoinventar == null ? SortOrder.Descending : _risikoinventar.ScenarioSortOrder;
            // Labels and scenarios are sorted with the same order so that label i still matches
            // scenario i.
            Schaeden.SortLabels(so, Labels2);
            // Der Text in den Label-Feldern ist bereits das Resultat des Sortieralgorithmus
            // daher müssen die Szenarien gleich sortiert werden:

            Schaeden.SortSchaeden(so, _data.schaeden, this._data);

            // All scenarios except the last are kept with the following row; the last one allows a
            // break after the evaluation block.
            for (int i=0; i<n-1; i++)
                RowSchaden(table, Labels2[i], i, true);
            int j = n - 1;
            RowSchaden(table, Labels2[j], j, false);
        }

        /// <summary>
        /// Adds an empty spacer row and an italic heading row, then the impact positions. Without
        /// an AO impact there is one row per WirkungAuf entry, and only the last of them lets a
        /// page break follow. With an AO impact there is a single row for the inventory's risk
        /// position with a fixed full weight.
        /// </summary>
        private void RenderWirkungsposition()
        {
            ILocalizeString t = _CentralServices.Translator(Central.Instance);
            bool BoolKeeptogether = true;


            TableRow row0 = table.AddRow();
            TableRow row1 = table.AddRow();
            row1.keeptogether = true;
            row1.italic = true;
            row1.AddCell(t["Ranalyse.Risikowirkung.Position"], false);  // WirkungAuf
            row1.AddCell(t["Ranalyse.Risikowirkung.Gewicht"], false);  // WirkungGewicht




            if (_data.HasAOWirkung == false)
            {
                for (int i = 0; i <= _data.WirkungAuf.Length - 1; i++)
                {
                    if (i == _data.WirkungAuf.Length - 1)
                        { BoolKeeptogether = false; }
                    // aktuelle Zeile bearbeiten
                    // WirkungAuf
                    string WirkungAuf = Evdavik.Aggr.CulturePositionLabel.GetLabel(_data.WirkungAuf[i].position);
                    // WirkungGewicht
                    string WirkungGewicht = _data.WirkungAuf[i].weight.ToString("0.#%");
                    
                    //Zeile in Mappe einfügen
                    RowWirkungsposition(table, WirkungAuf, WirkungGewicht, BoolKeeptogether);
                }
            }
            else
            {
                RowWirkungsposition(table, Evdavik.Aggr.CulturePositionLabel.GetLabel(Risikoinventar.Risikoposition), "100,0 %", BoolKeeptogether);
            }                                              
        }
        /// <summary>
        /// Each position gets an empty spacer row before it. The final keeptogether line overrides
        /// the true set on the data row with the caller's value.
        /// </summary>
        public void RowWirkungsposition(TableDef table, string WirkungAuf, string WirkungGewicht, bool BoolKeeptogether = true)
        {
            TableRow empty_row = table.AddRow();
            TableRow df_row = table.AddRow();
            df_row.keeptogether = true;
            df_row.AddCell(WirkungAuf, false);  // WirkungAuf
            df_row.AddCell(WirkungGewicht, false);  // WirkungGewicht
            table.rows[table.RowCount() - 1].keeptogether = BoolKeeptogether;
        }
    }
}
