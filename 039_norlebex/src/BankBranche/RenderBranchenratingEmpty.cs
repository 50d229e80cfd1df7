/*
 * Prints the industry questionnaire as a blank form from the shared industry catalog, with each
 * question's bold title, its text and one unticked box per option. It reads no document data, so
 * SetDocument is empty and rendering needs no setup first.
 */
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
  /// Branchenrating komplett ausdrucken
  /// </summary>
  [ReportAttribute( "BranchenratingEmpty", "BranchenratingEmpty" )]
  public class RenderBranchenratingEmpty : TableRenderInfo, IRenderDocument
  {
    public RenderBranchenratingEmpty()
    {
    }

    public override bool DisableCopy()
    {
      return true;
    }

    public override void RenderTable(RenderLayoutArgs r)
    {
      table = new TableDef { align = ContentAlignment.TopLeft };

      {
        var loc = Central.Instance.Translator();
        TableRow row = table.AddRow();
        row.CopyProperties(TableStyles.Title);
        row.AddCell();
        row.AddCell(loc[ "BB.Branche" ]);
      }
      Branchenfragenkatalog bfkatalog = BrancheExtension.branchenfragenkatalog;
      Brush[] brushes = new Brush[] { Brushes.White, Brushes.LightGray };
      int i = 0;
      Ball ball = new Ball(Color.LightBlue, Color.Blue);
      foreach (BranchenFrage f in bfkatalog.fragen)
      {
        TableRow row = table.AddRow();
        // The shade is picked per question, so all rows of a question share it.
        row.brush = brushes[i % 2];
        row.AddCell();
        row.AddCell(f.titel).bold = true;
        row = table.AddRow();
        row.brush = brushes[i % 2];
        row.AddCell();
        row.AddCell(f.text);
        foreach (branchenoption o in f.options)
        {
          row = table.AddRow();
          row.brush = brushes[i % 2];
          // Every option gets an empty box.
          row.AddCell(new UncheckedCell());
          row.AddCell(o.text);
        }
        i++;
      }

      // Fixed widths keep the box column at 30 and the text column at 500.
      table.Columns[ 0 ].fixedwidth = 30;
      table.Columns[ 1 ].fixedwidth = 500;
      table.Render( r.g );
      table.KeepAllTogether();
    }

    /// <summary>
    /// Empty because the blank form needs no rating.
    /// </summary>
    public void SetDocument(IDocument doc)
    {
    }

  }
}
