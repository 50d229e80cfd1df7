/*
 * Pairs a table cell with its position as a point.
 */
using System.Drawing;

namespace Evdavik.Elements.Table
{
    public class TableCellPos
    {
        public Point pos;
        public TableCell cell;

        public TableCellPos(TableCell cell, Point pos)
        {
            this.cell = cell;
            this.pos = pos;
        }
    }
}
