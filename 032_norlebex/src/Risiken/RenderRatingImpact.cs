/*
 * Builds a table that shows, for one plan year, the value each of six positions would need for the
 * rating to reach each of four thresholds, followed by the difference from the current value.
 * SetDocument wraps the document, builds a single-year impact calculation and processes every
 * position, so it must run before RenderTable reads the results. Clicking a result cell
 * reprocesses that position, marks the cell and hands the calculation to UpdateRI subscribers. The
 * state shared between render and click handling is ri, selected and istcolumn.
 */
using System;
using System.Linq;
using Evdavik;
using Evdavik.Properties;
using Evdavik.Numerics;
using Evdavik.Render;
using teldarel.data;
using Evdavik.Elements.Table;
using Services = Evdavik.Services;
using Evdavik.Aggr;
using Evdavik.Formatting;
//using Evdavik.Datentypen;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Documents;
using System.Drawing;
using Evdavik.Fluctuation;
using norlebex.Massnahmen;

namespace norlebex.Risiken
{
  [Report("RatingImpact", "RatingImpact")]
  public class RenderRatingImpact : TableRenderInfo, IRenderDocument
  {
    private RDoc doc;
    /// <summary>
    /// Column slot (1..5) where the orange cell with the current value is inserted, set in
    /// RenderTable from the rounded rating.
    /// </summary>
    int istcolumn;

    public delegate void UpdateRIDelegate(Zielwert.RatingImpact ri);

    /// <summary>
    /// alle Positionen, für die die Änderung angezeigt wird
    /// </summary>
    public static IDType<Prop>[] Lines = { Positionen.umsatzerloese, Positionen.materialaufwand, Positionen.EBITDASchaden, Positionen.ImpairmentSchaden, Positionen.EBITSchaden, Positionen.gezKapital };

    public event UpdateRIDelegate UpdateRI;
    protected int m_year;

    /// <summary>
    /// für welches Jahr wird die Tabelle angezeigt?
    /// kann per Data Binding verändert werden
    /// </summary>
    public int year
    {
      get { return m_year; }
      // Only the highlighted cell is reset here; ri is rebuilt by SetDocument, not by this setter.
      set { if (m_year != value) { selected = new Point(0, 0); m_year = value; } }
    }

    /// <summary>
    /// welche Eingabeposition wurde angeklickt?
    /// </summary>
    public string selectedItem { get; private set; }
    /// <summary>
    /// zur Weiterverarbeitung des ausgewählten Ergebnisses durch Alter Renderer
    /// </summary>
    public Zielwert.ZPoint SelectedResult
    {
      // selected.X is the threshold index 1..4 with the current-value column already taken out, so
      // X + 0.5 gives the threshold 1.5..4.5.
      get { return ri.Results[selectedItem].Periods[0][Positionen.Finanzrating, selected.X + 0.5]; }
    }
    private Zielwert.RatingImpact ri;

    protected Point selected = new Point(0, 0);

    /// <summary>
    /// Adds a row: label, then the value needed at each of the four thresholds, with the current
    /// value from j inserted in slot istcolumn.
    /// </summary>
    private void ErgLine(TableDef table, IDType<Prop> member, PropertyProvider j)
    {

      TableRow col = table.AddRow();
      //first column: value name
      col.AddCell(doc.doc.PositionLabel(member), false).align = ContentAlignment.MiddleLeft;

      var r = ri.Results[member].Periods[0];
      for (int i = 1; i <= 5; i++)
      {
        if (istcolumn == i)
          col.AddCell(doc.currency.Format(j[member]), false).brush = Brushes.Orange;
        if (i < 5)
        {
          // Records the index of the cell about to be added; cells after the current-value cell
          // are shifted back by one. With istcolumn 3, the cell for i = 3 lands at index 4,
          // becomes 3, and matches the threshold 3.5.
          var pos = new Point(col.cells.Count, table.RowCount() - 1);
          var n = col.AddCell(doc.currency.Format(r[Positionen.Finanzrating, 0.5 + i].X), false);
          //remove ist spalte from statistics
          if (pos.X > istcolumn)
            pos.X--;
          if (pos == selected)
          {
            n.BoxFrame = new Pen(Brushes.Red, 2);
          }
        }
      }

    }

    /// <summary>
    /// Same layout as ErgLine, but each cell holds the needed value minus the original value, so
    /// the current-value slot is "0".
    /// </summary>
    private void ErgLineDiff(TableDef table, IDType<Prop> member)
    {
      TableRow col = table.AddRow();
      //first column: value name
      col.AddCell(doc.doc.PositionLabel(member), false).align = ContentAlignment.MiddleLeft;
      var r = ri.Results[member].Periods[0];

      for (int i = 1; i <= 5; i++)
      {
        //initial state: selected cell
        if (istcolumn == i)
          col.AddCell("0", false).brush = Brushes.Orange;
        if (i < 5)
          col.AddCell(doc.currency.Format(-ri.currentPeriod.original[member] + r[Positionen.Finanzrating, 0.5 + i].X));
      }
    }
    public override void RenderTable(RenderLayoutArgs r)
    {
      this.table = new TableDef();
var loc=Services._CentralServices.Translator(Central.Instance);
var ji=(Jahresabschluss)ri.currentPeriod.original;
      table.align = ContentAlignment.MiddleRight;
      table.Columns[0].maxwidth = 300;


      // The rating is rounded to choose the slot; for example, 2.6 gives 3, so the orange cell
      // sits after the 1.5 and 2.5 columns. A NaN or infinite rating puts it last.
      var rating = ji["Finanzrating"];
      if (rating.IsNaNOrInfinity())
        istcolumn = 5;
      else
        istcolumn = (int)Math.Round(Math.Round(rating));

      var cols = table.AddRow();
      var hdr= string.Format("{1} = {0:0.#}",rating,loc["RI.Plan"]);
      cols.CopyProperties(TableStyles.Title);
      cols.AddCell($"{loc["RI.Value"]} {ji.bezeichnung}", false);


      // The header places the orange rating cell at the same slot as the data rows.
      if (istcolumn == 1)
        cols.AddCell(hdr).brush=Brushes.Orange;     
      var cn = Evdavik.Aggr.Charts.RenderFinanzratingVerteilung.notes;
      for (var i = 1; i < cn.Length; i++)
      {
        cols.AddCell($"<{i+0.5:0.0} ({cn[i-1]}-)",false);
        if (istcolumn == (i+1))
          cols.AddCell(hdr).brush=Brushes.Orange;
      }

      foreach (var Line in Lines)
        ErgLine(table, Line,ji);


      cols = table.AddRow();
      cols.CopyProperties(TableStyles.Header);
      cols.AddCell(loc["RI.Diff"], false).colspan = 6;
      foreach (var Line in Lines)
        ErgLineDiff(table, Line);

      TableStyles.DefaultTableFrame(table);
      // The first render only measures the columns. Columns 1 and 2 are then given the larger of
      // their widths, and columns 3 onward, as many as the requested levels, get their common
      // maximum, before the table is rendered again.
      table.Render(r.g);

      var ml = 0;
      table.Columns[1].fixedwidth=Math.Max(table.Columns[1].realwidth,table.Columns[2].realwidth);
      table.Columns[2].fixedwidth=table.Columns[1].fixedwidth;
      var levels=Services._Framework.NiveausRequested(Central.Instance).Length;
      var levele=3+levels;
      for (var i=3; i<levele; i++)
      {
        ml=Math.Max(ml,table.Columns[i].realwidth);
      }
      for (var i=3; i<levele; i++)
      {
        table.Columns[i].fixedwidth=ml;
      }
      table.KeepAllTogether();
      table.Render(r.g);
      //register click events on all cells of the result matrix
      foreach (var row in table.rows)
        foreach (var r2 in row.cells)
          r2.Clicked += new TableCell.ClickedHandler(c_Clicked);
    }

    /// <summary>
    /// event receiver, from TableCell
    /// </summary>
    /// <param name="link">cell position</param>
    private void c_Clicked(object link)
    {
      try
      {

      var u = (TableCellPos)link;
      // Row 0 is the title, so Y 1..Lines.Length covers only the first block of rows; X 0 is the
      // label column. Clicks in the difference block are ignored.
      if (UpdateRI != null && u.pos.X >= 1 && u.pos.Y >= 1 && u.pos.Y <= Lines.Length)
      {

        var position = Lines[u.pos.Y - 1];
        // Clicking the current-value cell clears the selection; any other cell stores the same
        // shifted position that ErgLine compares against.
        if (u.pos.X == istcolumn)
        {
          selected = new Point(0, 0);
          selectedItem = null;
        }
        else
        {
          selected = u.pos;
          if (selected.X > istcolumn)
            selected.X--;
          ri.Process(position);
          selectedItem = position.Name;
        }
        // Reset is called and subscribers are notified in both branches.
        ri.Reset();
        UpdateRI(ri);

      }
      }
      catch (Exception ex)
      {
        // Any failure in the click handling is reported and not rethrown.
        Services._CentralServices.ErrorHandler(Central.Instance).ReportError(ex);
        return;
      }

    }

	/// <summary>
	/// Returns null when the template has no measures member or the document holds no measures
	/// modification. Otherwise the list order is interest rate (if present), measures, remaining
	/// costs (added with 0, 0), then the normalizer (if present).
	/// </summary>
	static public ModificationList ModifierInclAusgleicher(IReadonlyDoc doc){
		//ohne Maßnahme überspringen
		if (Evdavik.Documents.Gouvernour.Template.HasMember(MN.MASSNAHMEN.Name))
	  {
			var mod0 = doc.Get<MassnahmenModification>(MN.MASSNAHMENMODIFIKATION);
			// keine Maßnahmen verorten - dann hier auch nix zu tun --> Direktverwendung von "original"
			if (mod0 != null)
			{
		    var mod1 = doc.Get<MassnahmenModificationRestkosten>(MN.MASSNAHMENRESTKOSTEN);
		    var mod2 = doc.Get<IPeriodModification>(MN.MASSNAHMENNORMALIZER);
        var mod3 = doc.Get<IPeriodModification>(MN.MASSNAHMENZINSSATZ);
		    var mod = new ModificationList(Services._CentralServices.Translator(Central.Instance)["SichereMassnahmen"]);
				if (mod3!=null) mod.Add(mod3);
				mod.Add(mod0);
		    if (mod1!= null) mod.Add(mod1,0,0);
				if (mod2 != null) mod.Add(mod2);
	  		return mod;
			}
		}
		return null;
	}


	/// <summary>
	/// wenn kein spezieller Ausgleicher berechnet wird, werden die Defaultwerte verwendet
    /// </summary>
    /// <param name="org">Daten des zu erstellenden Ratings</param>
    /// <param name="year">(Index des) Jahres im GJ</param>
    /// <param name="doc">Dokument, in dem der Ausgleicher gespeichert wird, falls es mehrere zu berechnende Ratings und Branchen gibt</param>
    static public JAAusgleich Ausgleicher(Jahresabschluss org, int year, IReadonlyDoc doc)
    {
      var reinvest = org[Positionen.impliziterZinssatz];

      if (Evdavik.Documents.Gouvernour.Template.HasMember(MN.MASSNAHMENNORMALIZER.Name))
      {
        var ausgleichAlt = doc.Get<IPeriodModification>(MN.MASSNAHMENNORMALIZER) as JAAusgleich;
        if (ausgleichAlt != null)
        {
          ausgleichAlt.fkzins = reinvest;
          return ausgleichAlt;
        }
      }
      var ausgleich = new DefaultAusgleich();
      ausgleich.fkzins = reinvest;
      return ausgleich;

    }

    Zielwert.RatingImpactSingleYear SingleYear(int year)
    {
      var jao = doc.planungen[year];
      var auss = Ausgleicher(jao, year, doc.doc);
      Zielwert.Zielposition lfs = new Zielwert.Zielposition()
      {
        Name = Positionen.Finanzrating,
        ZielWerte = new double[] { 1.5, 2.5, 3.5, 4.5 }
      };
      Zielwert.ZFactory zrelationen = new Zielwert.ZFactory(10, new Zielwert.Zielposition[] { lfs }, 1);
      Zielwert.RatingImpact.FunctionFactory fr = new Zielwert.RatingImpact.FunctionFactory(zrelationen, KorrelatedGrowth.Create(doc.planparameter), auss);
      //trick, damit der Effekt des Ausgleichers (normalizer) sichtbar wird
      jao = new JAROVorjahrAlternativeManager(jao).Alternative;

      // The impact period gets both the adjusted plan year and an alternative built on the
      // read-only plan template.
      var jafk = new JAAlternativeManager(jao, Services._GlobalTemplates.GlobalTemplates(Central.Instance).planreadonlytemplate).Alternative;
      return new Zielwert.RatingImpactSingleYear(new Zielwert.ImpactPeriod(year,jao, jafk), zrelationen, year, fr, null);
    }

    /// <summary>
    /// es können sich nach Document Binding auch die Parameter ändern
    /// </summary>
    public void SetDocument(IDocument doc)
    {
      this.doc = new RDoc(doc);
      // A year beyond the available plan years falls back to 0; the year setter then also clears
      // the selection.
      if (year >= this.doc.planungen.Length)
        year = 0;
      ri = this.SingleYear(year);
      // Every position is processed here because RenderTable reads ri.Results for all six lines.
      ri.ProcessAll();
    }
  }
}
