/*
 * Bundles what is needed to draw or handle one table cell: the view, the cell, the cell's
 * on-screen rectangle after scrolling and zoom, and the cell's state as reported by the view.
 * Callers either pass that rectangle in or let the second constructor work it out from the cell's
 * location.
 */
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Basics;

//
namespace Evdavik.Elements.Table
{
    public class CellArgs
    {
        public CellArgs(TableView tv, BaseTableMatrix.TableCell cell, RectangleF rcscrolledzoomed)
        {
            this.tv = tv;
            this.cell = cell;
            rc = rcscrolledzoomed;
            // The state is looked up once here, by the cell's column and row, so later changes in
            // the view do not show up in this object.
            state = tv.state(new cellPoint(cell.column, cell.row));
        }

        public CellArgs(TableView tv, BaseTableMatrix.TableCell cell)
        {
            // Used when the caller has no rectangle: tableRect works it out from the view and the
            // cell's location.
            tableRect TR = new tableRect(tv, cell.Location);
            this.tv = tv;
            this.cell = cell;
            this.rc = TR.WindowRectScrolledZoomed;
            state = tv.state(new cellPoint(cell.column, cell.row));
        }

        public RectangleF FullRectangleScrolledZoomed { get { return rc; } }
        public RectangleF PaddedRectangle
        {
            get
            {
                // Shrinks the full rectangle by the cell's paddings, e.g. rc (10,20,100,30) with
                // left 2, right 3, top 1 and bottom 4 gives (12,21,95,25).
                return new RectangleF(
                    rc.X + cell.LeftPadding,
                    rc.Y + cell.TopPadding,
                    rc.Width - cell.LeftPadding - cell.RightPadding,
                    rc.Height - cell.TopPadding - cell.BottomPadding);
            }
        }
        public TableView tv;
        public BaseTableMatrix.TableCell cell;
        protected RectangleF rc;
        public CellState state;
    }
}
