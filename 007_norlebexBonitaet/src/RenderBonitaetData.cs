/*
 * Builds the four-column "Fact-Sheet" table that opens the credit-management report. It reads from
 * the document given to SetDocument: general company data, the currency, the Bonitaet record and
 * the last of the actual annual statements. It then lays out label/value pairs row by row,
 * followed by a covenant block that sets actual figures against thresholds. SetDocument has to run
 * before RenderTable, because every value is read from the stored document only at render time.
 */
using System;
using Evdavik.Render;
using Evdavik.Elements.Table;
using System.Drawing;
using Evdavik.Documents;
using Evdavik.Algebra;
using norlebex.uprofil.data;
using teldarel.data;
using teldarel.commands;
using Evdavik.Properties;
using norlebex.uprofil;
using Evdavik.Key;
using Evdavik.Elements.Diagram;
using Evdavik;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
using Evdavik.Services;
using Evdavik.Formatting;
using static teldarel.data.JAConfig;
using System.Globalization;
using teldarel.MJPlanung;

namespace norlebex.Bonitaet
{
    public class RenderBonitaetData : TableRenderInfo, IRenderDocument
    {
        #region Data

        /// <summary>
        /// Document set by SetDocument. RenderTable reads all of its data from here when it runs,
        /// so changes made to the document before rendering show up in the output.
        /// </summary>
        private IDocument m_doc;

        #endregion

        #region Constructors

        public RenderBonitaetData()
        {
            // Keeps the table anchored at the left of the page instead of centring it.
            HorzCenterOnPage = false;
        }

        #endregion
        #region Methods

        public override void RenderTable(RenderLayoutArgs r)
        {
            // A fresh TableDef on each call keeps a repeated render from appending rows to the
            // previous table.
            table = new TableDef();
            table.CopyProperties(TableStyles.Regular);
            var allgemeines = m_doc.Get( teldarel.data.UP.Allgemeines );
            var currency = m_doc.Currency();
            var bonitaet = m_doc.Get( BonitaetExtension.Bonitaet );
            // letzter() picks the last entry of the actual annual statements. All statement
            // figures below are read from it by string key, so the keys must match the names the
            // statement uses.
            var jahresabschluss =m_doc.IstJahresabschluesse().letzter();

            TableCell cell;
            TableRow row;

            // The title spans all four columns, matching the four columns sized at the end.
            cell = table.AddRow().AddCell("Bonitätsmanagement Fact-Sheet");
            cell.colspan = 4;
            cell.CopyProperties(TableStyles.Header);

            // Each row in this block holds two label/value pairs. The left pair comes from the
            // general company data and the right pair from the Bonitaet record. The right-hand
            // label gets a black left frame that draws the divider between the halves.
            row = table.AddRow();
            var c1 = row.AddCell("Kontrahent");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic = true;
            row.AddCell(allgemeines.firma).align = ContentAlignment.MiddleLeft;
            c1 = row.AddCell("Analyst");
            c1.align = ContentAlignment.MiddleLeft;
            c1.bold = true;
            c1.italic= true;
            c1.LeftFrame = Pens.Black;
            row.AddCell(bonitaet.Analyst).align = ContentAlignment.MiddleLeft;

            row = table.AddRow();
            c1 = row.AddCell("Straße");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic = true;
            row.AddCell(allgemeines.strasse).align = ContentAlignment.MiddleLeft;
            c1 = row.AddCell("Abteilung");
            c1.italic= true;
            c1.align = ContentAlignment.MiddleLeft;
            c1.LeftFrame = Pens.Black;
            row.AddCell(bonitaet.Abteilung).align = ContentAlignment.MiddleLeft;

            row = table.AddRow();
            c1 = row.AddCell("PLZ & Ort");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic = true;
            // Postcode and town are joined with a comma and a space; for example, values "A" and
            // "B" become "A, B".
            row.AddCell(allgemeines.plz+", "+allgemeines.ort).align = ContentAlignment.MiddleLeft;
            c1 = row.AddCell("Telefon");
            c1.italic= true;
            c1.align = ContentAlignment.MiddleLeft;
            c1.LeftFrame = Pens.Black;
            // Bottom frames on the Telefon label and value close off the boxed contact block
            // (Analyst, Abteilung, Telefon). The Land row below has no frames.
            c1.BottomFrame = Pens.Black;
            cell = row.AddCell(bonitaet.Telefon);
            cell.align = ContentAlignment.MiddleLeft; 
            cell.BottomFrame = Pens.Black;

            row = table.AddRow();
            c1 = row.AddCell("Land");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic = true;
            row.AddCell(allgemeines.land).align = ContentAlignment.MiddleLeft;
            c1 = row.AddCell("Währung");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic = true;
            row.AddCell(currency.unit()).align = ContentAlignment.MiddleLeft;

            row = table.AddRow();
            c1 = row.AddCell("Gerichtsstand");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic = true;
            row.AddCell(bonitaet.Gerichtsstand).align = ContentAlignment.MiddleLeft;
            c1 = row.AddCell("Eigentümer");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic = true;
            row.AddCell(bonitaet.Eigentümer).align = ContentAlignment.MiddleLeft;

            // An empty row serves as a spacer between the address block and the date/financial
            // block.
            row = table.AddRow();

            row = table.AddRow();
            c1 = row.AddCell("JA per");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic= true;
            // ToShortDateString formats with the current culture, so the date layout depends on
            // the machine running the report.
            row.AddCell(bonitaet.JAPer.ToShortDateString()).align = ContentAlignment.MiddleLeft;

            c1 = row.AddCell("Eigenkapital");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic= true;
            // currency.Format renders the statement figure in the document's currency;
            // Jahresueberschuss and BilanzsummeAktiv below follow the same pattern.
            row.AddCell(currency.Format(jahresabschluss["eigenkapital"])).align = ContentAlignment.MiddleLeft;

            row = table.AddRow();
            c1 = row.AddCell("Datum Rating");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic = true;
            row.AddCell(bonitaet.RatingPer.ToShortDateString()).align = ContentAlignment.MiddleLeft;
            c1 = row.AddCell("JÜ");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic = true;
            row.AddCell(currency.Format(jahresabschluss["Jahresueberschuss"])).align = ContentAlignment.MiddleLeft;

            row = table.AddRow();
            c1 = row.AddCell("letzte Kreditüberprüfung");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic = true;
            row.AddCell(bonitaet.KreditprüfungPer.ToShortDateString()).align = ContentAlignment.MiddleLeft;
            c1 = row.AddCell("Bilanzsumme");
            c1.align = ContentAlignment.MiddleLeft;
            c1.italic= true;
            row.AddCell(currency.Format(jahresabschluss["BilanzsummeAktiv"])).align = ContentAlignment.MiddleLeft;

            // The "Profile" label spans all four columns, and the next row puts the company remark
            // across the full width beneath it.
            row = table.AddRow();
            row.align = ContentAlignment.MiddleLeft;
            cell = row.AddCell("Profile");
            cell.colspan = 4;
            cell.italic= true;

            row = table.AddRow();
            row.align = ContentAlignment.TopLeft;
            cell = row.AddCell( allgemeines.bemerkung );
            cell.colspan = 4;
            // The cell's own MiddleLeft alignment is set on the remark cell, while the row itself
            // is given TopLeft.
            cell.align = ContentAlignment.MiddleLeft;

            row = table.AddRow();
            c1 = row.AddCell("Empfehlung");
            c1.italic = true;
            c1.align = ContentAlignment.MiddleLeft;
            row.AddCell(bonitaet.Recommendation).align = ContentAlignment.MiddleLeft;
            c1 = row.AddCell("Sicherheit / WKV / Vertrag");
            c1.italic = true;
            c1.align = ContentAlignment.MiddleLeft;
            row.AddCell(bonitaet.Sicherheit); 
            row.align = ContentAlignment.MiddleLeft;

            row = table.AddRow();
            c1 = row.AddCell("Rating Historie");
            c1.italic = true;
            c1.align = ContentAlignment.MiddleLeft;
            row.AddCell(bonitaet.RatingHistorie);
            row.align = ContentAlignment.MiddleLeft;
            c1 = row.AddCell("Limitart");
            c1.italic = true;
            c1.align = ContentAlignment.MiddleLeft;
            row.AddCell(bonitaet.CDS);
            row.align = ContentAlignment.MiddleLeft;

            // Header for the covenant block: name, actual value and threshold occupy three of the
            // four columns.
            row = table.AddRow();
            c1 = row.AddCell("Covenant");
            c1.italic = true;
            c1.bold = true;
            c1.align = ContentAlignment.MiddleLeft;
            c1 = row.AddCell("IST-Wert");
            c1.italic = true;
            c1.bold = true;
            c1.align = ContentAlignment.MiddleLeft;
            c1 = row.AddCell("Grenzwert");
            c1.italic = true;
            c1.bold = true;
            row.align = ContentAlignment.MiddleLeft;

            row = table.AddRow();
            // Each covenant row shows the value from the annual statement next to the threshold
            // stored in the Bonitaet record.
            c1 = row.AddCell("TNW-pauschal");
            c1.italic = true;
            c1.align = ContentAlignment.MiddleLeft;
            row.AddCell(currency.Format(jahresabschluss["TNWPauschal"]));
            c1.align = ContentAlignment.MiddleLeft;
            row.AddCell(currency.Format(bonitaet.GrenzwertTNW));
            row.align = ContentAlignment.MiddleLeft;

            row = table.AddRow();
            c1 = row.AddCell("bilanzielles Eigenkapitalquote");
            c1.italic = true;
            c1.align = ContentAlignment.MiddleLeft;
            // The statement holds the ratio as a fraction, so it is scaled to percent first. The
            // "##.##" pattern drops leading and trailing zeros: 0.2534 becomes "25.34%", 0.005
            // becomes ".5%", and 0 becomes just "%". InvariantCulture fixes the decimal point as a
            // dot.
            var eqbilanziell= 100*jahresabschluss["eigenkapitalquotebilanziell"];
            row.AddCell(eqbilanziell.ToString("##.##",CultureInfo.InvariantCulture)+"%");
            c1.align = ContentAlignment.MiddleLeft;
            row.AddCell(bonitaet.GrenzwertEKQ);
            row.align = ContentAlignment.MiddleLeft;

            row = table.AddRow();
            // The external rating row has the same shape as the covenant rows: label, current
            // rating, then rating threshold.
            c1 = row.AddCell("externes Rating");
            c1.italic= true;
            c1.align = ContentAlignment.MiddleLeft;
            row.AddCell(bonitaet.ExternesRating).align = ContentAlignment.MiddleLeft;
            row.AddCell(bonitaet.GrenzwertRating);
            row.align = ContentAlignment.MiddleLeft;

            // Light grey lines are drawn between all inner cells, in addition to the black frames
            // set on individual cells.
            table.setInnerFrame(Pens.LightGray);

            // All four columns are at least 150 wide. The first column may grow to 240 and the
            // others to 250.
            table.Columns[0].minwidth = 150;
            table.Columns[0].maxwidth = 240; 
            table.Columns[1].minwidth = 150;
            table.Columns[1].maxwidth = 250; 
            table.Columns[2].minwidth = 150;
            table.Columns[2].maxwidth = 250; 
            table.Columns[3].minwidth = 150;
            table.Columns[3].maxwidth = 250; 

            // The table is rendered against r.g first; usefullwidth then applies the page width
            // rounded to a whole number.
            table.Render(r.g);
            table.usefullwidth(r.g, (int)(Math.Round(r.pagewidth)));
        }

        /// <summary>
        /// Only stores the document; no data is read until RenderTable runs.
        /// </summary>
        public void SetDocument(IDocument doc)
        {
            m_doc = doc;
        }
        #endregion
    }
}
