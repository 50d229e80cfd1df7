/*
 * Prints the bank questionnaire as a blank form. It has the same title, question title, text and
 * option rows as the completed printout, but every option box is drawn unticked. It uses no
 * document data, so SetDocument does nothing and the table can be rendered without any setup.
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
  /// Banken-Rating komplett ausdrucken
  /// </summary>
  [ReportAttribute( "BankenratingEmpty", "BankenratingEmpty" )]
  public class RenderBankenratingEmpty : TableRenderInfo, IRenderDocument
  {
    public RenderBankenratingEmpty()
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
        row.AddCell(loc[ "BB.Bank" ]);
      }
      Branchenfragenkatalog bfkatalog = BankExtension.bankenfragenkatalog;
      Brush[] brushes = new Brush[] { Brushes.White, Brushes.LightGray };
      int i = 0;
      Ball ball = new Ball(Color.LightBlue, Color.Blue);
      foreach (BranchenFrage f in bfkatalog.fragen)
      {
        TableRow row = table.AddRow();
        // The shade is chosen per question, not per row, so a question's title, text and option
        // rows form one colored block.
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
          // The box is unticked whatever the document holds.
          row.AddCell(new UncheckedCell());
          row.AddCell(o.text);
        }
        i++;
      }

      // The narrow first column fits the 16-pixel box, and the 500-wide second column carries all
      // the text.
      table.Columns[ 0 ].fixedwidth = 30;
      table.Columns[ 1 ].fixedwidth = 500;
      table.Render( r.g );
      table.KeepAllTogether();
    }

    public void SetDocument(IDocument doc)
    {
    }

  }
}
