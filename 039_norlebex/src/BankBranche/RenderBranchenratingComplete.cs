/*
 * Prints the full industry questionnaire as a checklist from the document's UP.Branche rating.
 * Each question in the shared industry catalog gets a bold title row, a text row and one row per
 * option, with the stored option ticked. SetDocument must run before RenderTable.
 */
using System;
using System.Drawing;
using norlebex.EP;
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
  /// Branchenrating komplett ausdrucken
  /// </summary>
  [ReportAttribute( "BranchenratingComplete", "BranchenratingComplete" )]
  public class RenderBranchenratingComplete : TableRenderInfo, IRenderDocument
  {
    private rating branchenrating;

    public RenderBranchenratingComplete()
    {
    }

    public override bool DisableCopy()
    {
      return true;
    }

    public override void RenderTable(RenderLayoutArgs r)
    {
      // Rendering stops when SetDocument has not supplied a rating.
      if (branchenrating == null) throw new ArgumentNullException( "RenderBranchenrating-doc");

      table = new TableDef { align = ContentAlignment.TopLeft };

      {
        var loc = Central.Instance.Translator();
        TableRow row = table.AddRow();
        row.CopyProperties( TableStyles.Title );
        row.AddCell();
        row.AddCell( loc[ "BB.Branche" ] );
      }
      Branchenfragenkatalog bfkatalog = BrancheExtension.branchenfragenkatalog;
      Brush[] brushes = new Brush[] { Brushes.White, Brushes.LightGray };
      int i = 0;
      Ball ball = new Ball(Color.LightBlue, Color.Blue);
      foreach (BranchenFrage f in bfkatalog.fragen)
      {
        TableRow row = table.AddRow();
        // Each question gets one shade, alternating white and light gray by question index.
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
          // Options are numbered from 0 in catalog order, and the row whose number equals the
          // stored option for f.nr gets the ticked box. For example, a stored 1 ticks the second
          // option.
          row.AddCell(CheckedCell.Create( branchenrating.GetOption( f.nr ) == op ) );
          row.AddCell( o.text );
          op++;
        }
        i++;
      }


      // Column 0 carries only the 16-pixel box, and column 1 carries all the text.
      table.Columns[0].fixedwidth = 30;
      table.Columns[1].fixedwidth = 500;
      table.Render(r.g);
      table.KeepAllTogether();
    }

    private void SetData(rating branchenrating)
    {
      this.branchenrating = branchenrating;
    }

    /// <summary>
    /// Stores the document's industry rating, which each later render reads.
    /// </summary>
    public void SetDocument(IDocument doc)
    {
      SetData(doc.Get(UP.Branche));
    }

  }
}
