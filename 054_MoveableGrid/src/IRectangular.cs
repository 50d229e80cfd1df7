using System;
using System.Linq;
using System.Drawing;

namespace MoveableGrid
{
    /// <summary>
    /// Converter which converts a Position from grid to pixel or from pixel to grid
    /// </summary>
    public interface IGridConverter
    {
        /// <summary>
        /// Rectangle on the Grid
        /// </summary>
        /// <param name="rect"></param>
        /// <returns></returns>
        RectangleF BoundingRect(IRectangular rect);

        /// <summary>
        /// Convert from Pixel to grid
        /// </summary>
        /// <param name="p"></param>
        /// <returns></returns>
        Point PixelToGrid(PointF p);

        /// <summary>
        /// Convert from grid to pixel
        /// </summary>
        /// <param name="p"></param>
        /// <returns></returns>
        PointF GridToPixel(Point p);
    }

    /// <summary>
    /// Interface IRectangular contains all values to size a Shape on the Grid and
    /// a method how it can be drawed
    /// </summary>
    public interface IRectangular
    {
        /// <summary>
        /// Grid column and row, not pixels. MoveableGrid multiplies them by its cell size.
        /// </summary>
        int X { get; set; }
        int Y { get; set; }

        /// <summary>
        /// Size in unzoomed pixels. BoundingRect centers this size in the cell.
        /// </summary>
        int Height { get; set; }
        int Width { get; set; }

        /// <summary>
        /// returns wheather the Shape contain s the Point pt
        /// </summary>
        /// <param name="pt"></param>
        /// <returns></returns>
        bool Contains(PointF pt);

        /// <summary>
        /// Draw the Shape by an given <see cref="Graphics"/> at a given location. A <see cref="IGridConverter"/> depending on the Shape, sometimes this is not needed.
        /// </summary>
        /// <param name="g"></param>
        /// <param name="location"></param>
        void Draw(Graphics g, PointF location, IGridConverter Grid);
        /// <summary>
        /// Hidden shapes are skipped when painting and when sizing the scroll area.
        /// </summary>
        bool Visible { get; set; }
        /// <summary>
        /// MoveableGrid flips this when the plus/minus image is clicked, and only if Expandable is
        /// true.
        /// </summary>
        bool Expanded { get; set; }
        bool Expandable { get; }
    }
}
