/*
 * Lays out its text as a one-row, one-cell table centered horizontally on the page, its column
 * fixed to the page width rounded to an int; an optional style table's properties are then copied
 * over.
 */
using Evdavik.Elements.Table;
using System;

namespace Evdavik.Render
{
    public class LabelRenderInfo : TableRenderInfo
    {
        public string text { get; set; }
        public TableItem style { get; set; }
        public LabelRenderInfo(TableItem style = null)
        {
            HorzCenterOnPage = true;
            this.style = style;
        }

        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef();
            table.AddRow().AddCell(text, false);
            table.Columns[0].fixedwidth = checked((int)Math.Round(r.pagewidth));
            if (style != null)
                table.CopyProperties(style);
            table.Render(r.g);
        }
    }
}
