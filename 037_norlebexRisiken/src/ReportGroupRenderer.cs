/*
 * Builds three report tables from a simulation document: two cockpit tables of risk, performance
 * and rating key figures for one year and alternative, and a scale that maps five relevance levels
 * to percentage and currency bands. Each renderer first receives its document through SetData or
 * SetDocument, which wraps the findings and the currency for that document. RenderTable then
 * creates a fresh TableDef, fills it row by row with translated labels, and renders it into the
 * graphics of the layout args. When the findings are absent, the cockpit tables render a single
 * centred result-missing row instead.
 */
using System;
using System.Drawing;

using Evdavik;
using Evdavik.Algebra;
using Evdavik.Aggr;
using Evdavik.Destiny;
using Evdavik.Distribution;
using Evdavik.DropZone;
using SimOptions = Evdavik.Aggr.SimOptions;
using Likeliness = Evdavik.Sim.Likeliness;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Sim;
using Evdavik.Elements.Table;

using Evdavik.Render;
using Evdavik.Formatting;
using Evdavik.Services;

using teldarel.MJPlanung;
using teldarel.data;

namespace norlebex.Risiken
  {
  /// <summary>
  /// Kennzahlen für das Risikomanagement, wie im Cockpit aufgezeichnet
  /// </summary>
  public class RenderKennzahlenManagementCockpit : TableRenderInfo
    {
    /// <summary>
    /// Passed to Risikokennzahlen.Format for lines that show ratios, while amount lines use the
    /// document currency.
    /// </summary>
    readonly teldarel.common.currency percent = new teldarel.common.currency { name = "percent", text = "%", exponent = -2 };
    /// <summary>
    /// Created in SetData and null until SetData has run, which RenderTable checks first.
    /// </summary>
    SafeWrap<Findings> m_sim;
    SafeWrap<INumberConvertible<double>> m_currency;
    IDocument m_doc;
    /// <summary>
    /// Set from the "cockpit" entry of the requested levels at the start of each RenderTable, so it
    /// is already current when AddLine reads it.
    /// </summary>
    double quantilniveau;
    /// <summary>
    /// Jahresindex
    /// </summary>
    public int year { get; set; }
    /// <summary>
    /// Alternativenindex
    /// </summary>
    public int alternative { get; set; }

    /// <summary>
    /// Appends a two-cell row with the translated label and the value from action formatted at
    /// quantilniveau, right-aligned. It writes to the table field, so it is only valid after
    /// RenderTable has created that table.
    /// </summary>
    void AddLine(INumberFormat<double> format, string label, System.Func<double , double> action)
      {
      var row = table.AddRow();
      row.AddCell(Central.Instance.Translator()[label]);
      row.AddCell(teldarel.MJPlanung.Risikokennzahlen.Format(format, quantilniveau, action)).align = ContentAlignment.MiddleRight;
      }

    /// <summary>
    /// Érstellt die Tabelle zur Anzeige der Kernaussagen des Risikomanagements im Cockpit
    /// </summary>
    /// <param name="r"></param>
    public override void RenderTable(RenderLayoutArgs r)
      {
      // Only guards against SetData never having run; a document whose findings are absent takes
      // the result-missing branch below.
      if (m_sim == null) throw new ArgumentNullException("RenderRisikokennzahlen-data");
      quantilniveau = Central.Instance.NiveausRequested()["cockpit"];
      table = new TableDef();

      if (m_sim.Content == null)
        {
        table.align = ContentAlignment.MiddleCenter;
        table.AddRow().AddCell(Central.Instance.Translator()["ResultMissing"]);
        // The single cell spans nearly the page: a page width of 500.4 rounds to 500, giving a
        // fixed width of 495.
        table.Columns[0].fixedwidth = (int)Math.Round(r.pagewidth) - 5;
        table.Render(r.g);
        return;
        }
      table.align = ContentAlignment.TopLeft;
      var row = table.AddRow();
      var word = Central.Instance.Translator();
      row.CopyProperties(TableStyles.Header);
      // The percent format multiplies by 100, so a level of 0.995 is shown as "99.5% Niveau".
      row.AddCell(string.Format("Risikomaße {0:0.#%} Niveau", quantilniveau)).colspan = 2;
      var rk = new teldarel.MJPlanung.Risikokennzahlen(m_sim.Content) { year = this.year, alternative = this.alternative };

      AddLine(m_currency.Content, "RAC", rk.RAC);
      // This lambda ignores its argument and returns the mw of the "eigenkapitalzurdeckung"
      // result, while the neighbouring lines pass methods of rk.
      AddLine(percent, "EKDeckung.Cockpit", (n) => rk.Result("eigenkapitalzurdeckung").mw);
      AddLine(percent, "EKDeckung", rk.Eigenkapitaldeckung);
      AddLine(m_currency.Content, "LQBedarf", rk.LiquiditaetsBedarf);

      // The first of these two rows stays empty as a spacer; the second becomes the next section
      // header.
      row = table.AddRow();
      row = table.AddRow();
      row.CopyProperties(TableStyles.Header);
      row.AddCell("Performancemaße").colspan = 2;
      AddLine(percent, "RORAC.Cockpit", rk.RORAC);
      AddLine(percent, "RACUmsatz.Cockpit", rk.RACUmsatz);
      AddLine(percent, "RORACE.Cockpit", rk.RORACE);

      // ratingname stays empty when there is no Insolvenz likeliness for this year and
      // alternative, or when the scale returns no class.
      var scale = FinanzratingFunction.rconstants.Scale(SimOptions.RisikoOptions().scalename);
      teldarel.data.RatingClass ratingClass = null;
      if (m_sim.Content.Likeliness["Insolvenz", year, alternative] != null)
        ratingClass = scale.Classify(m_sim.Content.Likeliness["Insolvenz", year, alternative].Probability);
      string ratingname = "";
      if (ratingClass != null) { ratingname = ratingClass.rating; }
      row = table.AddRow();
      row.CopyProperties(TableStyles.Header);
      row.AddCell("Ratingkenzahlen").colspan = 2;

      row = table.AddRow();
      row.AddCell(word["Illiquiditaet"]);
      // A missing likeliness leaves an empty value cell; otherwise the probability is scaled by
      // 100 with one decimal, so 0.0123 becomes "1.2%".
      if (m_sim.Content.Likeliness["Illiquiditaet", year, alternative] == null)
        row.AddCell("");
      else
        row.AddCell(string.Format("{0:0.0}%", 100 * m_sim.Content.Likeliness["Illiquiditaet", year, alternative].Probability)).align = ContentAlignment.MiddleRight;

      row = table.AddRow();
      row.AddCell(word["Ueberschuldung"]);
      if (m_sim.Content.Likeliness["Ueberschuldung", year, alternative] == null)
        row.AddCell("");
      else
        row.AddCell(string.Format("{0:0.0}%", 100 * m_sim.Content.Likeliness["Ueberschuldung", year, alternative].Probability)).align = ContentAlignment.MiddleRight;

      row = table.AddRow();
      row.AddCell(word["InsolvenzWkt.Cockpit"]);
      if (m_sim.Content.Likeliness["Insolvenz", year, alternative] == null)
        row.AddCell("");
      else
        row.AddCell(string.Format("{0:0.0}% (Rating: {1})", 100 * m_sim.Content.Likeliness["Insolvenz", year, alternative].Probability, ratingname)).align = ContentAlignment.MiddleRight;

      // Adds an empty trailing row before the frame is applied.
      _ = table.AddRow();
      TableStyles.DefaultTableFrame(table);
      table.Columns[0].fixedwidth = 130;
      table.Columns[1].fixedwidth = 130;
      table.Render(r.g);
      }
    /// <summary>
    /// Setzt das Dokument in dem die Simulationsergebnisse liegen
    /// </summary>
    /// <param name="doc"></param>
    public void SetData(IDocument doc)
      {
      // The wrappers are rebuilt only when a different document instance arrives; passing the same
      // document again keeps them.
      if (doc != m_doc)
        {
        m_doc = doc;
        m_sim = new(doc, SimResult.Findings);
        m_currency = Allg.CURRENCY.Wrap(doc);
        }
      }
    }

  /// <summary>
  /// Art der Darstellung der Relevanz eines Risikos auf der Risikolandkarte
  /// </summary>
  [Evdavik.Infrastructure.Attributes.Report("Relevanzskala", "Relevanzskala")]
  public class RenderRelevanzskala : TableRenderInfo, IRenderDocument
    {
    RDoc data;

    /// <summary>
    /// Adds one scale row with the level, a percentage band, a currency band (wert times each
    /// limit) and the text. If lower is below upper, both bands are ranges: lower 0.1, upper 0.2
    /// and wert 1,000,000 give "10% … 20%" and "100,000 … 200,000", joined by the translated "bis"
    /// word. A positive lower with a zero upper marks the open top level as "&gt;10%". Any other
    /// pair leaves both band cells empty.
    /// </summary>
    private void RenderLine(TableDef table, int relevanz, float lowerlimit, float upperlimit, float wert, string text)
      {
      var row = table.AddRow();
      row.align = ContentAlignment.MiddleCenter;
      row.AddCell(relevanz.ToString());

      if (lowerlimit < upperlimit)
        {
        row.AddCell(string.Format("{0:0.}% {2} {1:0.}%", lowerlimit * 100, upperlimit * 100, Central.Instance.Translator()["Relevanzskala.bis"]));
        row.AddCell(string.Format("{0:#,##0} {2} {1:#,##0}", wert * lowerlimit, wert * upperlimit, Central.Instance.Translator()["Relevanzskala.bis"]));
        }
      else if (lowerlimit > 0f & upperlimit == 0f)
        {
        row.AddCell(string.Format(">{0:0.}%", lowerlimit * 100));
        row.AddCell(string.Format(">{0:#,##0}", wert * lowerlimit));
        }
      else
        {
        row.AddCell();
        row.AddCell();
        }
      row.AddCell(text).align = ContentAlignment.MiddleLeft;
      }

    /// <summary>
    /// Erstellt die Tabelle selbst
    /// </summary>
    /// <param name="R"></param>
    public override void RenderTable(RenderLayoutArgs R)
      {
      // Throws unless SetData or SetDocument has run.
      if (data == null) throw new ArgumentNullException("RenderRelevanz-data");
      var word = Central.Instance.Translator();
      table = new TableDef();

      var row = table.AddRow();
      row.CopyProperties(TableStyles.Title);
      row.AddCell(word["Relevanzskala.Heading"]).colspan = 4; ;

      // This row opens the header block through beginheader, and row2 closes it through endheader.
      var rowHeader = table.AddRow(new TableRow());
      rowHeader.CopyProperties(TableStyles.Header);
      rowHeader.AddCell(word["Relevanzskala.Basisgroesse"]);
      var rr = data.doc.Risikorelevanz();
      rowHeader.AddCell(rr.basis + " " + data.currency.Format(rr.wert, false)).colspan = 3;
      rowHeader.beginheader = true;

      var row2 = table.AddRow(new TableRow());
      row2.CopyProperties(TableStyles.Header);
      row2.AddCell(word["Relevanzskala.Relevanz"]);
      row2.AddCell(word["Relevanzskala.percent"]);
      row2.AddCell(string.Format(word["Relevanzskala.currency"], data.currency.text()));
      row2.AddCell(word["Relevanzskala.Auspraegung"]);
      row2.endheader = true;
      var mRelevanzService = new norlebex.Risiken.data.RisikoRelevanzTextService(rr);
      if (mRelevanzService != null)
        {
        // Each level's upper limit is the next level's lower limit. Level 1 starts at 0, and level
        // 5 passes an upper limit of 0 so it renders as open-ended. Limits that do not ascend fall
        // into the empty-cell case.
        RenderLine(table, 1, 0f, rr.limit12, (float)rr.wert, mRelevanzService.RelevanzText(new(1)));
        RenderLine(table, 2, rr.limit12, rr.limit23, (float)rr.wert, mRelevanzService.RelevanzText(new(2)));
        RenderLine(table, 3, rr.limit23, rr.limit34, (float)rr.wert, mRelevanzService.RelevanzText(new(3)));
        RenderLine(table, 4, rr.limit34, rr.limit45, (float)rr.wert, mRelevanzService.RelevanzText(new(4)));
        RenderLine(table, 5, rr.limit45, 0f, (float)rr.wert, mRelevanzService.RelevanzText(new(5)));
        }

      TableStyles.DefaultTableFrame(table);
      table.KeepAllTogether();
      table.Render(R.g);
      // The first render measures the table. If it is wider than the page, the text column shrinks
      // by the overflow plus one and the table is rendered again: a width of 620 on a 600 page
      // with realwidth 250 gives 229.
      if (table.size.Width > R.pagewidth)
        {
        table.Columns[3].fixedwidth = (int)Math.Round(table.Columns[3].realwidth - (table.size.Width - R.pagewidth + 1));
        table.Render(R.g);
        }
      }
    /// <summary>
    /// Setzt das Dokument mit den Informationen über die Risikogrößen
    /// </summary>
    /// <param name="data"></param>
    public void SetData(RDoc data)
      {
      this.data = data;
      }
    /// <summary>
    /// Wraps the document in a new RDoc on every call, whereas SetData takes a prepared RDoc.
    /// </summary>
    void IRenderDocument.SetDocument(IDocument doc)
      {
      data = new RDoc(doc);
      }
    }

  /// <summary>
  /// kennzahlen für das Management (Cockpit)
  /// </summary>
  public class RenderRisikoKennzahlenCockpit : TableRenderInfo, IRenderDocument, IAlternativeChild, IYearChild
    {
    readonly teldarel.common.currency percent = new teldarel.common.currency { name = "percent", text = "%", exponent = -2 };
    /// <summary>
    /// Shared between AddLine calls. With newline false, AddLine appends to the row left by the
    /// previous call or by RenderTable, so most rows hold two label/value pairs across four
    /// columns.
    /// </summary>
    TableRow row;

    SafeWrap<Findings> m_sim;
    SafeWrap<INumberConvertible<double>> m_currency;
    IDocument m_doc;
    double quantilniveau;

    /// <summary>
    /// Jahresindex
    /// </summary>
    public int Year { get; set; }
    /// <summary>
    /// Allternativenindex
    /// </summary>
    public int Alternative { get; set; }

    /// <summary>
    /// When newline is true a new row is started first; otherwise the two cells extend the current
    /// row.
    /// </summary>
    void AddLine(bool newline, INumberConvertible<double> format, string label, System.Func<double, double> action)
      {
      if (newline)
        row = table.AddRow();
      row.AddCell(Central.Instance.Translator()[label]);
      row.AddCell(teldarel.MJPlanung.Risikokennzahlen.Format(format, quantilniveau, action)).align = ContentAlignment.MiddleRight;
      }

    /// <summary>
    /// bereitet die Tabelle auf anzuzeigen
    /// </summary>
    /// <param name="r"></param>
    public override void RenderTable(RenderLayoutArgs r)
      {
      // Checks m_doc instead of m_sim; SetDocument sets both together.
      if (m_doc == null) throw new ArgumentNullException("RenderRisikokennzahlen-doc");
      table = new TableDef();

      if (m_sim.Content == null)
        {
        table.align = ContentAlignment.MiddleCenter;
        table.AddRow().AddCell(Central.Instance.Translator()["ResultMissing"]);
        table.Columns[0].fixedwidth = (int)Math.Round(r.pagewidth) - 5;
        table.Render(r.g);
        return;
        }

      // Read only after the result-missing check, so that early return never touches the requested
      // levels.
      quantilniveau = Central.Instance.NiveausRequested()["cockpit"];
      teldarel.MJPlanung.Risikokennzahlen rk = new(m_sim.Content) { year = Year, alternative = Alternative };

      table.align = ContentAlignment.TopLeft;
      row = table.AddRow();
      var word = Central.Instance.Translator();
      row.CopyProperties(TableStyles.Header);
      // The title is a translated format string that takes the level as argument and spans all
      // four columns.
      row.AddCell(string.Format(word["Cockpit.Title"], quantilniveau)).colspan = 4;

      // Captured by the Variationskoeffizient lambda below, which divides its mabw by its mw.
      var evs = m_sim.Content.Result["ErgebnisVorSteuer", Year, Alternative];

      AddLine(true, m_currency.Content, "RAC", rk.RAC);
      AddLine(false, m_currency.Content, "EKDeckung.Cockpit", (n) => rk.Result("eigenkapitalzurdeckung").mw);
      AddLine(true, percent, "EKDeckung", rk.Eigenkapitaldeckung);

      AddLine(false, percent, "RORAC.Cockpit", rk.RORAC);
      AddLine(true, percent, "RACUmsatz.Cockpit", rk.RACUmsatz);
      AddLine(false, percent, "RORACE.Cockpit", rk.RORACE);

      // The null-conditional turns a missing "_CC_UI_Total" likeliness into NaN instead of
      // throwing.
      AddLine(true, percent, "Gefaehrdungswahrscheinlichkeit.Cockpit", (n) => m_sim.Content.Likeliness["_CC_UI_Total", Year, Alternative]?.Probability ?? double.NaN);
      AddLine(false, percent, "Variationskoeffizient", (n) => evs.mabw / evs.mw);

      var scale = FinanzratingFunction.rconstants.Scale(SimOptions.RisikoOptions().scalename);
      teldarel.data.RatingClass ratingClass = null;
      if (m_sim.Content.Likeliness["Insolvenz", Year, Alternative] != null)
        ratingClass = scale.Classify(m_sim.Content.Likeliness["Insolvenz", Year, Alternative].Probability);
      string ratingname = "";
      if (ratingClass != null) { ratingname = ratingClass.rating; }

      // The illiquidity pair is added by hand as the left half of a new row; the LQBedarf line
      // below fills its right half.
      row = table.AddRow();
      row.AddCell(word["Illiquiditaet"]);
      if (m_sim.Content.Likeliness["Illiquiditaet", Year, Alternative] == null)
        row.AddCell("");
      else
        row.AddCell(string.Format("{0:0.0}%", 100 * m_sim.Content.Likeliness["Illiquiditaet", Year, Alternative].Probability)).align = ContentAlignment.MiddleRight;

      AddLine(false, m_currency.Content, "LQBedarf", rk.LiquiditaetsBedarf);
      // Starts the row whose right half receives the Insolvenz cells added next.
      AddLine(true, percent, "Ueberschuldung", (n) => m_sim.Content.Likeliness["Ueberschuldung", Year, Alternative].Probability);

      row.AddCell(word["InsolvenzWkt.Cockpit"]);
      if (m_sim.Content.Likeliness["Insolvenz", Year, Alternative] == null)
        row.AddCell("");
      else
        row.AddCell(string.Format("{0:0.0}% (Rating: {1})", 100 * m_sim.Content.Likeliness["Insolvenz", Year, Alternative].Probability, ratingname)).align = ContentAlignment.MiddleRight;

      // A closing note row that spans all four columns.
      table.AddRow().AddCell(word["Note1"]).colspan = 4;

      TableStyles.DefaultTableFrame(table);
      // Only the label columns 0 and 2 get a fixed width of 130; the value columns 1 and 3 have
      // none set here.
      table.Columns[0].fixedwidth = 130;
      table.Columns[2].fixedwidth = 130;
      table.Render(r.g);
      }

    /// <summary>
    /// setzt das Dokument für den Inhalt
    /// </summary>
    /// <param name="doc"></param>
    public void SetDocument(IDocument doc)
      {
      // The same-instance check keeps the existing wrappers when the document does not change.
      if (doc != m_doc)
        {
        m_doc = doc;
        m_sim = new(doc, SimResult.Findings);
        m_currency = Allg.CURRENCY.Wrap(doc);
        }
      }

    }
  }
