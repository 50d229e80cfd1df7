/*
 * Renders the industry rating as a chart table with one row per catalog question, a rating ball
 * for the chosen option, a total row and a negative/positive legend. The table is rendered twice.
 * The first pass measures it, then the rating column is widened to the page and all question rows
 * get one common height before the second pass. SetDocument must supply the rating before
 * RenderTable runs.
 */
using System;
using System.Drawing;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Services;
using teldarel.data;

namespace norlebex.BankBranche
{
  /// <summary>
  /// Branchenrating-Rendering
  /// </summary>
  [ReportAttribute( "Branchenrating", "Branchenrating" )]
  public class RenderBranchenrating : TableRenderInfo, IRenderDocument
  {
    private rating branchenrating;

    public RenderBranchenrating()
    {
    }

    public override bool DisableCopy()
    {
      return true;
    }

    public override void RenderTable(RenderLayoutArgs r)
    {
      // Stops rendering if SetDocument has not supplied a rating.
      if (branchenrating == null) throw new ArgumentNullException( "RenderBranchenrating-doc");

      table = new TableDef { align = ContentAlignment.TopLeft };

      var loc = Central.Instance.Translator();
      {
        {
          TableRow row = table.AddRow();
          row.CopyProperties( TableStyles.Title );
          row.AddCell( loc[ "BB.Branche" ] ).colspan = 3;
        }
        // A blank, header-styled spacer across all three columns at row index 1, which the
        // row-height loop below counts on.
        TableCell last = table.AddRow().AddCell(" ");
        last.colspan = 3;
        last.CopyProperties(TableStyles.Header);
      }
      Branchenfragenkatalog bfkatalog = BrancheExtension.branchenfragenkatalog;
      Brush[] brushes = new Brush[] { Brushes.White, Brushes.LightGray };
      int i = 0;
      Ball ball = new Ball(Color.LightBlue, Color.Blue);
      foreach (BranchenFrage f in bfkatalog.fragen)
      {
        TableRow row = table.AddRow();
        row.brush = brushes[i % 2];
        i++;
        row.AddCell( f.titel );
        // The option index is negated onto the cell's -4 to 0 scale, so option 0 gives 0 and
        // option 3 gives -3. The cell spans both rating columns.
        TableCell c = row.AddCell( new RatingCell( ball, -branchenrating.GetOption( f.nr ), -4, 0, true, 12.0f ) );
        c.colspan = 2;
      }
      {
        TableCell last = table.AddRow().AddCell(" ");
        last.colspan = 3;
        last.CopyProperties(TableStyles.Header);
      }

      {
        TableRow row = table.AddRow();
        row.AddCell( loc[ "BB.GesamtBranche" ] ).bold = true;
        // The rating's total, computed against the same catalog, is negated onto a -5 to -1 scale.
        TableCell c = row.AddCell( new RatingCell( ball, (float)-branchenrating.gesamt( true, BrancheExtension.branchenfragenkatalog ), -5, -1, true, 12.0f ) );
        c.colspan = 2;
        row.TopPadding = 4;
        row.BottomPadding = 4;
      }

      {
        TableRow row = table.AddRow();
        row.AddCell();
        row.AddCell( loc["BB.negativ"] ).align = ContentAlignment.MiddleLeft;
        row.AddCell( loc["BB.positiv"] ).align = ContentAlignment.MiddleRight;
      }

      table.Columns[1].minwidth = 50;
      table.Columns[2].minwidth = 50;
      table.Columns[ 0 ].fixedwidth = 300;
      // This first render measures the natural table width and row heights used below.
      table.Render( r.g );

      // rating column gets the rest of the page width
      if (table.size.Width < r.pagewidth) {
        // For example, a page width of 800, a table width of 600 and a column 1 real width of 100
        // give 100 + 800 - 600 = 300.
        table.Columns[1].fixedwidth = (int)Math.Round(table.Columns[1].realwidth + r.pagewidth - table.size.Width);
      }

      int maxheight = 0;
      // Rows run title (0), spacer (1), questions, spacer, total and legend, so RowCount is the
      // number of questions plus 5. Indices 2 to RowCount-4 are exactly the question rows: with 3
      // questions, rows 2, 3 and 4.
      for (i = 2; i <= table.RowCount()-4; i++) maxheight = Math.Max(maxheight, table.rows[i].height);
      for (i = 2; i <= table.RowCount()-4; i++) table.rows[i].minheight = maxheight;
      // The second render applies the widened column and the equal row heights.
      table.Render(r.g);

      table.KeepAllTogether();
    }

    private void SetData(rating branchenrating)
    {
      this.branchenrating = branchenrating;
    }

    public void SetDocument(IDocument doc)
    {
      SetData(doc.Get(UP.Branche));
    }

  }
}
