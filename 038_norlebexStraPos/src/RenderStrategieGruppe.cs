/*
 * Renders a strategy group's heading block, always starting on a new page. The category name from
 * the catalogue becomes a coloured title row, followed by the group comment when it has text.
 * SetData must provide the group before RenderTable, which throws without it.
 */
using System;
using cp=Evdavik.Elements;
using cs=Evdavik;
using Evdavik.Render;
using Evdavik.Elements.Table;
using System.Drawing;

namespace norlebex.StraPos
{
  public class RenderStrategieGruppe : Evdavik.Render.TableRenderInfo
  {
    //================================================================================
    public RenderStrategieGruppe()
    {
      ForcePageBreakBefore = true;
    }

    private StrategieGroupInventar m_data;
    private Strategien m_katalog; 
    //================================================================================
    public override void RenderTable(Evdavik.Render.RenderLayoutArgs p)
    {
      //----- check dependencies
      if(m_data == null)
        throw new ArgumentNullException("RenderStrategieGruppe");

      //----- prepare table definition
      table = new TableDef();
      table.align = ContentAlignment.TopLeft;

      //----- set the individual column settings
      table.Columns[0].fixedwidth = (int)Math.Round(p.pagewidth);

      //----- header
      TableRow row;

      row = table.AddRow();
      // The group's name is the key used to look up the category title in the catalogue.
      row.AddCell(m_katalog.Kategorie(m_data.name));
      // Title styling is copied first, then the brush and text colour are overridden for white
      // text on the base background colour.
      row.CopyProperties(TableStyles.Title); row.brush = new SolidBrush(cs.BaseCtrl.BaseColors.Background); row.textcolor = Color.White;
      // For a null comment the null-conditional length is null, so the comparison is false and no
      // row is added, just as for an empty comment.
      if (m_data.comment?.Length > 0)
        table.AddRow().AddCell(m_data.comment);

      //----- style
      TableStyles.DefaultTableFrame(table);

      //----- render
      table.Render(p.g);
    }

    //================================================================================
    public void SetData(StrategieGroupInventar data, Strategien katalog)
    {
      m_data = data;
      m_katalog = katalog;
    }
  }
}
