/*
 * Renders the risks linked to a strategy dimension as a nine-column table. A heading and a column
 * header row are followed by one row per risk with name, relevance, probability, worst case, plan,
 * actual, sensitivity, a traffic-light cell and a remark. With no risks the table stays empty but
 * is still framed, sized and rendered. SetData must provide the dimension before RenderTable,
 * which throws otherwise.
 */
using System;
using Evdavik;
using Evdavik.Services;
using cp = Evdavik.Elements;
using cs = Evdavik;
using Evdavik.Render;
using Evdavik.Elements.Table;
using System.Drawing;
using norlebex.StraPos;
using FullAmpelCell = norlebex.GFAnalyse.FullAmpelCell;

namespace norlebex.StraPos
{
  public class RenderStrategieMappeRisiken : Evdavik.Render.TableRenderInfo
  {
    public RenderStrategieMappeRisiken()
    {
      padding.Top = 10;
    }
    private StrategieDimension m_data = null;

    //================================================================================
    public override void RenderTable(RenderLayoutArgs p)
    {
      //----- check dependencies
      if(m_data == null)
        throw new ArgumentNullException("RenderRisikomappe-data");

      //----- prepare table definition
      table = new TableDef();
      //----- API contents
      var l=Central.Instance.Translator();

      //----- risikoinventar-infos
      TableRow zeile;
      if (m_data.risikoinventar.list.Count > 0)
      {
        //----- header
        zeile = table.AddRow();
        zeile.CopyProperties(TableStyles.Header);
        // The heading spans all nine columns and is kept together.
        zeile.AddCell(l["VC.Risiken"]).colspan = 9;
        zeile.keeptogether = true;

        zeile = table.AddRow();
        zeile.AddCell(l["VC.Name"]);
        zeile.AddCell(l["VC.Relevanz"]);
        zeile.AddCell(l["VC.Wahrscheinlichkeit"]);
        zeile.AddCell(l["VC.WorstCase"]);
        zeile.AddCell(l["VC.PlanWert"]);
        zeile.AddCell(l["VC.IstWert"]);
        zeile.AddCell(l["VC.Sensitivitaet"]);
        zeile.AddCell(l["VC.DeltaKennzahl"]);
        zeile.AddCell(l["VC.Bemerkung"]);
        zeile.CopyProperties(TableStyles.Header);
        // The bound is fixed once, and risks are written in list order.
        for (int rs = m_data.risikoinventar.list.Count - 1,
                 ri = 0; ri <= rs; ri++)
        {
          zeile = table.AddRow();
          zeile.AddCell(m_data.risikoinventar.list[ri].Bezeichnung);
          zeile.AddCell(m_data.risikoinventar.list[ri].RelevanzText());
          // Probability is shown as a percentage with at most one decimal; for example, 0.125
          // prints as 12.5% and 0.1 as 10%.
          zeile.AddCell(m_data.risikoinventar.list[ri].eintritt.ToString("0.#%")).align = ContentAlignment.MiddleRight;
          zeile.AddCell(m_data.risikoinventar.list[ri].worstcase.ToString());
          zeile.AddCell(m_data.risikoinventar.list[ri].PlanWert.ToString()).align = ContentAlignment.MiddleRight;
          zeile.AddCell(m_data.risikoinventar.list[ri].IstWert.ToString()).align = ContentAlignment.MiddleRight;
          zeile.AddCell(m_data.risikoinventar.list[ri].Sensitivitaet.ToString()).align = ContentAlignment.MiddleRight;
          // The risk's delta is shifted by the dimension's yellow threshold before Ampel turns it
          // into a light; the cell carries no text.
          zeile.AddCell(new FullAmpelCell(m_data.Ampel(m_data.risikoinventar.list[ri].Delta + m_data.SchwelleGelb), ""));
          zeile.AddCell(m_data.risikoinventar.list[ri].Bemerkung);
        }
      }

      //----- style
      TableStyles.DefaultTableFrame(table);

      //----- set the individual column settings
      table.Columns[2].fixedwidth = 80;
      // Columns 2 to 6 (probability through sensitivity) get fixed widths, with 100 for the actual
      // value. Name, relevance, delta and remark are left free.
      table.Columns[3].fixedwidth = 80;
      table.Columns[4].fixedwidth = 80;
      table.Columns[5].fixedwidth = 100;
      table.Columns[6].fixedwidth = 80;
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
