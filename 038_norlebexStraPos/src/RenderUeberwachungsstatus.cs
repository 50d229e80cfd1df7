/*
 * Lists the strategy dimensions with an indicator whose monitoring is due, sorted by days exceeded
 * with the largest first. Each row shows dimension, indicator, monitoring, last measurement, cycle
 * and days exceeded. The class serves as its own comparer for that sort. SetData must supply the
 * inventory before RenderTable, which reads it without a check.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Services;
using Evdavik.Render;
using Evdavik.Elements.Table;
using System.Drawing;

namespace norlebex.StraPos
{
  public class RenderUeberwachungsstatus : Evdavik.Render.TableRenderInfo, IComparer, IComparer<StrategieDimension>
  {
    private Strategieinventar si;
    public RenderUeberwachungsstatus()
    {
    }

    public int Compare(object x, object y)
    {
      // Subtracting x from y sorts in descending order: x with 3 days and y with 10 gives 7, so x
      // goes after y.
      return ((StrategieDimension)y).UeberwachungExceed() - ((StrategieDimension)x).UeberwachungExceed();
    }

    public int Compare(StrategieDimension x, StrategieDimension y)
    {
      // The typed comparison defers to the object one, so both comparer interfaces order alike.
      return Compare((object)x, (object)y);
    }

    //========================================================================
    public override void RenderTable(RenderLayoutArgs r)
    {
      //** table contents /////////////////////////////////////////////////////
      table = new TableDef();
      table.align = ContentAlignment.TopLeft;
      var l = Central.Instance.Translator();
      TableRow row = null;
      {

        //----- title
        if (r.printing)
        {
          row = table.AddRow();
          row.CopyProperties(TableStyles.Title);
          // The title appears only when printing and spans the six columns.
          row.AddCell(l["VC.Ueberwachungsstatus"]).colspan = 6;
          row.isheader = true;
        }
      }

      //----- header
      row = table.AddRow();
      row.AddCell(l["VC.Dimension"]);
      row.AddCell(l["VC.Kennzahl"]);
      row.AddCell(l["VC.Ueberwachung"]);
      row.AddCell(l["VC.LetzteMessung"]);
      row.AddCell(l["VC.Zyklus"]);
      row.AddCell("Tage\r\nüberschritten");
      row.CopyProperties(TableStyles.Header);

      //----- body
      foreach (var d in si.StrategienMitKennzahl.Where(s => s.UeberwachungNoetig()).OrderBy(x => x, this))
      {
        // Rows follow the filtered order. OrderBy with this comparer is stable, so dimensions with
        // equal days exceeded keep their inventory order.
        row = table.AddRow();
        row.AddCell(d.titel);
        row.AddCell(d.strategischekennzahl);
        row.AddCell(d.bewertung);
        row.AddCell(d.LetzteMessung());
        row.AddCell(d.ZyklusText());
        // Days exceeded are right-aligned like numbers.
        row.AddCell(d.UeberwachungExceed().ToString()).align = ContentAlignment.MiddleRight;
      }

      //----- style
      TableStyles.DefaultTableFrame(table);

      //----- calc and render
      table.Render(r.g);
    }

    //========================================================================
    public void SetData(Strategieinventar si)
    {
      this.si = si;
    }
  }
}
