/*
 * Renders the full sheet of one strategy dimension as a two-column label/value table. It has an
 * overview block, a monitoring block with optional cause and effect trees and a Soll/Ist scale,
 * and then one numbered block per measure. RenderLine writes most rows; depending on a general
 * option, it skips rows whose trimmed value is empty. SetData must provide the dimension, currency
 * format, inventory and catalogue before RenderTable; only the dimension is checked, and a missing
 * one throws. Unless the collaterisk print option is set, the sheet begins on a new page.
 */
using System;
using System.Collections.Generic;
using Evdavik;
using Evdavik.Services;
using cp=Evdavik.Elements;
using cs=Evdavik;
using Evdavik.Render;
using Evdavik.Elements.Table;
using System.Drawing;
using norlebex.StraPos;

namespace norlebex.StraPos
{
  public class RenderStrategieMappe : Evdavik.Render.TableRenderInfo
  {
    public RenderStrategieMappe()
    {
      ForcePageBreakBefore=!Evdavik.Aggr.PrintOptions.CurrentInstance.collaterisk;
    }
    //================================================================================
    public string EmptyDate(DateTime d) =>
      d.Ticks > 0 ? d.ToShortDateString() : string.Empty;

    //================================================================================
    private void RenderLine(TableDef table, string name, string content, bool keeptogether = true)
    {
      // Null becomes empty, so Trim and the length test below work on every input.
      if (content == null) content = string.Empty;
      content = content.Trim();
      // The row is written when the trimmed text is non-empty or when noemptylines is off. With
      // the option on, a value of only spaces leaves no row.
      if (content.Length > 0 | !Evdavik.Aggr.GeneralOptions.CurrentInstance.noemptylines)
      {
        var row = table.AddRow();
        row.AddCell(name);
        row.AddCell(content);
      }
      // This runs even when no row was added, so the flag then lands on whatever row came last,
      // such as the block header.
      table.rows[table.RowCount() - 1].keeptogether = keeptogether;
    }

    private StrategieDimension m_data=null;
    private cs.Formatting.INumberConvertible<double> m_currency=null;
    private Strategieinventar m_si;
    private Strategien m_katalog=null;

    //================================================================================
    public override void RenderTable(RenderLayoutArgs p)
    {
      //----- check dependencies
      if(m_data == null)
        throw new ArgumentNullException("RenderRisikomappe-data");

      //----- API contents
      var l=Central.Instance.Translator();

      //----- prepare table definition
      table = new TableDef();
      table.Columns.Clear();
      table.align = ContentAlignment.TopLeft;
      // From a width of 400 upwards, the label column is fixed at 200 and the value column gets
      // the rest less 5; for example, 600 gives 200 and 395. Narrower pages are split in half, so
      // 300 gives 150 and 150.
      if (p.pagewidth >= 400f)
      {
        table.Columns[0].fixedwidth = 200;
        table.Columns[1].fixedwidth = (int)Math.Round(p.pagewidth - (200 + 5));
      }
      else
      {
        table.Columns[0].fixedwidth = (int)Math.Round(p.pagewidth / 2f);
        table.Columns[1].fixedwidth = (int)Math.Round(p.pagewidth / 2f);
      }
      TableRow zeile;
      {
        //----- header
        zeile = table.AddRow();
        zeile.CopyProperties(TableStyles.Title);
        // bezeichnung() serves both as the title here and as the first overview line below.
        zeile.AddCell(m_data.bezeichnung()).colspan = 2;
        zeile.keeptogether = true;

        zeile = table.AddRow();
        zeile.CopyProperties(TableStyles.Header);
        zeile.AddCell(l["VC.Uebersicht"]).colspan = 2;
        zeile.keeptogether = true;

        //----- body
        RenderLine(table, l["VC.Bezeichnung"], m_data.bezeichnung(), true);
        RenderLine(table, l["VC.Zielsetzung"], m_data.zielsetzung, true);
        RenderLine(table, l["VC.Verantwortlicher"], m_data.owner, true);
        RenderLine(table, l["VC.Bedeutung"], m_data.BedeutungText(), true);
        // The strategy field is the catalogue category looked up by the dimension's number.
        RenderLine(table, l["VC.Strategiefeld"], m_katalog.Kategorie(m_data.nr), true);
        RenderLine(table, l["VC.ErfasstAm"], m_data.erfassungsdatum, true);
        RenderLine(table, l["VC.BeschreibungWechselwirkungMitRisiken"], m_data.beschreibung, true);

        //----- header
        zeile = table.AddRow();
        zeile.CopyProperties(TableStyles.Header);
        zeile.AddCell(l["VC.Ueberwachung"]).colspan = 2;
        zeile.keeptogether = true;
        var ueberwachungHeader = zeile;

        //----- body
        RenderLine(table, l["VC.VerantwortlichBewertung"], m_data.bewertung, true);
        RenderLine(table, l["VC.UeberwachungsuBewertungszyklus"], m_data.ZyklusText(), true);

        // A global switch decides whether the cause and effect trees are shown.
        if (SIExtension.UrsacheWirkung)
        {
          zeile = table.AddRow();
          zeile.AddCell(l["VC.Ursachen"]).bold = true;
          zeile.AddCell(l["VC.Wirkungen"]).bold = true;

          zeile = table.AddRow();
          // The parent tree goes under causes and the child tree under effects. Each gets its own
          // new Stack, so the two traversals share no state.
          zeile.AddCell(new TreeCell(m_data.ParentTree(m_si, new System.Collections.Stack())));
          zeile.AddCell(new TreeCell(m_data.ChildTree(m_si, new System.Collections.Stack())));
        }

        RenderLine(table, l["VC.BeschreibungMessgrößeErmittlungsverfahren"], m_data.messgroesse, true);
        //----- body
        zeile = table.AddRow();
        // The two labels are stacked with a line break beside one cell that draws both the target
        // and the actual value.
        zeile.AddCell(l["SPos.Soll"] + "\r\n" + l["SPos.Ist"]);
        zeile.AddCell(new DoubleScaleCell(Color.Black,
          m_data.soll, m_data.ist, 0, 6));

        //----- remove previously inserted line when no single was added
        if (table.rows[table.RowCount() - 1] == ueberwachungHeader)
          table.DeleteRow(table.RowCount() - 1);
      }

      // Measures are numbered from 1 in list order, and the loop bound is fixed before the first
      // pass.
      if (m_data.massnahmen != null && m_data.massnahmen.count > 0)
        for (int ms = m_data.massnahmen.count - 1, mi = 0; mi <= ms; mi++)
        {
          RowMassnahme(table, mi + 1, m_data.massnahmen[mi]);
        }

      // When the dimension has linked risks, the table keeps no bottom padding.
      if (m_data.risikoinventar.list.Count > 0) 
        padding.Bottom = 0;

      //----- style
      TableStyles.DefaultTableFrame(table);
      table.TopPadding = 1;
      table.BottomPadding = 1;

      //----- calc and render
      table.Render(p.g);

      // Called after Render, with the page width rounded to a whole number.
      table.usefullwidth(p.g, (int)Math.Round(p.pagewidth));

    }
    //================================================================================
    public void RowMassnahme(TableDef table, int nr, Massnahme m)
    {
      // Opens a measure block with a header naming the measure number. The measure's fields are
      // then written through RenderLine, so the empty-line option applies here too.
      TableRow zeile = table.AddRow();
      var l=Central.Instance.Translator();
      //----- header
      zeile.CopyProperties(TableStyles.Header);
      zeile.align = ContentAlignment.TopLeft;
      // The translated text serves as the format string and receives nr as its first argument.
      zeile.AddCell(string.Format(l["VC.MaßnahmeNr"], nr)).colspan = 2;
      zeile.keeptogether = true;
      RenderLine(table, l["VC.Bezeichnung"], m.bezeichnung);
      RenderLine(table, l["VC.Zielsetzung"], m.zielsetzung);
      RenderLine(table, l["VC.RisikobewaeltigungsArt"], m.arttext());
      RenderLine(table, l["VC.Status"], m.statustext());
      RenderLine(table, l["VC.BeschreibungWechselwirkungen"], m.wechselwirkungen);
      // Planned and incurred costs are both formatted with the currency given to SetData.
      var paraname = teldarel.common.numberformat.format(m.Einfuehrungskosten, 0, m_currency,-1,false);
      RenderLine(table, l["VC.GeplanteEinführungskosten"], paraname);
      paraname = teldarel.common.numberformat.format(m.Angefallenekosten, 0, m_currency,-1,false);
      RenderLine(table, l["VC.angefalleneKosten"], paraname);
      RenderLine(table, l["VC.FreigegebenVon"], m.Freigegeben_durch);

      //----- body
      RenderLine(table, l["VC.FreigegebenAm"],
        EmptyDate(m.Freigegeben_am));
      // Like the approval date above, unset dates come back empty from EmptyDate, and the
      // empty-line rule then decides whether their rows appear.
      RenderLine(table, l["VC.DurchfuehrungVon"],
        EmptyDate(m.Durchfuehrung_Begin));
      RenderLine(table, l["VC.DurchfuehrungBis"],
        EmptyDate(m.Durchfuehrung_Ende));
      RenderLine(table, l["VC.DurchfuehrungDurch"], m.Durchfuehrung_Durch);
      RenderLine(table, l["VC.AusschoepfungInhaltlich"], m.ausschoepfung_inhaltlich);
      RenderLine(table, l["VC.AusschoepfungZeitlich"], m.ausschoepfung_zeitlich);
    }

    //================================================================================
    public void SetData(StrategieDimension data, cs.Formatting.INumberConvertible<double> currency,
      Strategieinventar si, Strategien katalog)
    {
      m_data = data;
      m_currency = currency;
      m_si=si;
      m_katalog = katalog;
    }
  }
}
