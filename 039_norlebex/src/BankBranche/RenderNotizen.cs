/*
 * Lists the remarks for a rating under a header row. Each catalog question whose answer has a
 * non-empty remark gets one row, with the question title on the left and the remark on the right.
 * SetData supplies both the rating and the catalog and must run before RenderTable. The report
 * nodes pass the bank or industry catalog that matches the rating.
 */
using System;
using System.Drawing;
using Evdavik;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Render;
using Evdavik.Services;
using teldarel.data;

namespace norlebex.BankBranche
{
  /// <summary>
  ///  Bemerkungen für Banken- und Branchenrating
  /// </summary>
  public class RenderNotizen : TableRenderInfo
    {
      private rating bankenrating;
      private Branchenfragenkatalog katalog;

      public override bool DisableCopy()
      {
        return true;
      }

      public override void RenderTable(RenderLayoutArgs r)
      {
        // SetData must have supplied a rating before rendering.
        if (bankenrating == null) throw new ArgumentNullException( "RenderBankenrating-br");

        table = new TableDef { align = ContentAlignment.TopLeft };
        {
          TableCell c = table.AddRow().AddCell(Central.Instance.Translator()[ "BB.Remarks" ]);
          c.colspan = 2;
          c.CopyProperties(TableStyles.Header);
        }
        Brush[] brushes = new Brush[] { Brushes.White, Brushes.LightGray };
        Ball ball = new Ball(Color.LightBlue, Color.Blue);
        int i = 0;
        foreach (BranchenFrage f in katalog.fragen)
        {
          branchenantwort a = bankenrating.Find(f.nr);
          // Skips both a null answer, handled by ?., and an answer whose remark is null or empty.
          if (!String.IsNullOrEmpty(a?.remark))
          { 
            TableRow row = table.AddRow();
            row.brush = brushes[i % 2];
            row.AddCell(f.titel);
            row.AddCell(a.remark);
          }
          // i advances for every question, shown or not, so shading follows the question index.
          // Remarks on questions 0 and 2 both come out white.
          i++;
        }
        // If only the header row exists, there are no remarks, so the table is emptied and no lone
        // header is printed.
        if (table.RowCount() == 1)
          table.rows.Clear();

        table.Columns[0].fixedwidth = 300;
        // The remark column takes the page width left after the 300-wide title column. For
        // example, a page of 800 gives 500.
        table.Columns[1].fixedwidth = (int)Math.Round(r.pagewidth - 300.0f);
        table.Render(r.g);
        table.KeepAllTogether();
      }

      public void SetData(rating bankenrating, Branchenfragenkatalog katalog)
      {
        this.bankenrating = bankenrating;
        this.katalog = katalog;
      }

  }
}
