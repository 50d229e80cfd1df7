/*
 * Lists a dimension's recorded measurements in array order as a three-column table of date, value
 * and remark, under a translated heading. With no measurements the table stays empty but is still
 * framed and rendered. SetData must provide the dimension first, or RenderTable throws.
 */
using System;
using Evdavik;
using Evdavik.Services;
using cp=Evdavik.Elements;
using cs=Evdavik;
using Evdavik.Render;
using Evdavik.Elements.Table;
using System.Drawing;

namespace norlebex.StraPos
{
  public class RenderStrategieKennzahlen : TableRenderInfo
  {
   
    private StrategieDimension m_data = null;
    //================================================================================
    public override void RenderTable(RenderLayoutArgs p)
    {
      //----- check dependencies
      if(m_data == null)
        throw new ArgumentNullException("RenderStrategieKennzahlen-data");

      //----- prepare table definition
      table = new TableDef();

      //-----
      if (m_data.messwerte != null && m_data.messwerte.Length > 0)
      {
        var zeile = table.AddRow();
        zeile.CopyProperties(TableStyles.Header);
        zeile.AddCell(Central.Instance.Translator()["VC.Messwerte"]).colspan = 3;
        // The heading row is marked to be kept together.
        zeile.keeptogether = true;
        // The upper bound is taken once before the loop, so indices run from 0 to Length − 1.
        for (int zs = m_data.messwerte.Length - 1, zm = 0; zm <= zs; zm++)
        {
          zeile = table.AddRow();
          zeile.AddCell(m_data.messwerte[zm].DatumDt.ToString());
          // "N" uses the culture's group separator and decimal digits; for example, 1234.5 shows
          // as 1,234.50 under en-US.
          zeile.AddCell(m_data.messwerte[zm].WertSg.ToString("N")).align = ContentAlignment.MiddleRight;
          zeile.AddCell(m_data.messwerte[zm].anmerkung);
        }
      }

      //----- style
      TableStyles.DefaultTableFrame(table);

      //----- set the individual column settings
      table.Columns[0].fixedwidth = 80;
      // The date and value columns are fixed at 80 each; only the remark column has no fixed
      // width.
      table.Columns[1].fixedwidth = 80;
      table.TopPadding = 1;
      table.BottomPadding = 1;

      //----- calc and render
      table.Render(p.g);

      // Called after Render, with the page width rounded to a whole number.
      table.usefullwidth(p.g, (int)Math.Round(p.pagewidth));

    }

    //================================================================================
    public void SetData(StrategieDimension data)
    {
      m_data = data;
    }
  }
}
