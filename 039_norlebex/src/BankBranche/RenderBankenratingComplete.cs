/*
 * Prints the full bank questionnaire as a checklist. Each catalog question gets a bold title row,
 * a text row and one row per option, and the option stored in the document's bank rating is shown
 * ticked. SetDocument supplies the rating and must run before RenderTable.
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
  /// Banken-Rating komplett ausdrucken
  /// </summary>
  [ReportAttribute( "BankenratingComplete", "BankenratingComplete" )]
  public class RenderBankenratingComplete : TableRenderInfo, IRenderDocument
  {
    private rating branchenrating;

    public RenderBankenratingComplete()
    {
    }

    public override bool DisableCopy()
    {
      return true;
    }

    public override void RenderTable( RenderLayoutArgs r )
    {
      // Rendering stops here if SetDocument has not supplied a rating.
      if (branchenrating == null) throw new ArgumentNullException( "RenderBranchenrating-doc");

      table = new TableDef { align = ContentAlignment.TopLeft };

      {
        var loc = Central.Instance.Translator();
        TableRow row = table.AddRow();
        row.CopyProperties( TableStyles.Title );
        row.AddCell();
        row.AddCell( loc[ "BB.Bank" ] );
      }
      Branchenfragenkatalog bfkatalog = BankExtension.bankenfragenkatalog;
      Brush[] brushes = new Brush[] { Brushes.White, Brushes.LightGray };
      int i = 0;
      Ball ball = new Ball(Color.LightBlue, Color.Blue);
      foreach (BranchenFrage f in bfkatalog.fragen)
      {
        TableRow row = table.AddRow();
        // All rows of a question share one shade, and the shade alternates by question: question 0
        // is white, question 1 light gray, question 2 white again.
        row.brush = brushes[i%2];
        row.AddCell();
        row.AddCell(f.titel).bold = true;
        row = table.AddRow();
        row.brush = brushes[i % 2];
        row.AddCell();
        row.AddCell( f.text );
        int op = 0;
        foreach (branchenoption o in f.options)
        {
          row = table.AddRow();
          row.brush = brushes[i % 2];
          // op counts options from 0, so a stored option of 2 ticks the third option row. A stored
          // value that matches no index leaves every box of that question empty.
          row.AddCell(CheckedCell.Create( branchenrating.GetOption( f.nr ) == op ) );
          row.AddCell( o.text );
          op++;
        }
        i++;
      }


      // Column 0 holds only the 16-pixel checkbox image. Column 1 holds the titles, texts and
      // options at a fixed width.
      table.Columns[0].fixedwidth = 30;
      table.Columns[1].fixedwidth = 500;
      table.Render(r.g);
      table.KeepAllTogether();
    }

    private void SetData(rating branchenrating)
    {
      this.branchenrating = branchenrating;
    }

    public void SetDocument(IDocument doc)
    {
      SetData(doc.Get(UP.Bank));
    }

  }
}
