/*
 * Table cell that paints its background and frame lines, then a coloured circle centred vertically
 * in the cell.
 */
using System;
using Evdavik.Elements.Table;
using System.Drawing;
using Render;

namespace norlebex.GFAnalyse
{
  public class CircleCell:TableCell
  {
    protected readonly float diameter;
    protected readonly int colorindex;
    protected readonly Size ss;

    public CircleCell(int colorindex, float diameter, Size suggestedsize)
      : base()
    {
      this.colorindex = colorindex;
      this.diameter = diameter;
      this.ss = suggestedsize;
    }

    public override void Draw(Graphics g, Point pos) {
      // The cell rectangle uses the size that Render fixed, so Render must run before Draw.
      RectangleF rct = new RectangleF(pos.X, pos.Y, size.Width, size.Height);

      if (brush == null)
        throw new InvalidOperationException("No Default Brush in Table");
      g.FillRectangle(brush, rct.X, rct.Y, rct.Width, rct.Height);
      if (TopFrame != null)
        g.DrawLine(TopFrame, rct.X, rct.Y, rct.Right, rct.Y);
      if (LeftFrame != null)
        g.DrawLine(LeftFrame, rct.X, rct.Y, rct.X, rct.Bottom);
      if (RightFrame != null)
        g.DrawLine(RightFrame, rct.Right, rct.Y, rct.Right, rct.Bottom);
      if (BottomFrame != null)
        g.DrawLine(BottomFrame, rct.X, rct.Bottom, rct.Right, rct.Bottom);
      float r = (float)(width / 2.0);
      // With the legend's 16×16 cell and diameter 12, the circle's top edge sits at pos.Y + 2;
      // horizontally it is centred on half of width.
      DataCircle.DrawCircle(colorindex, g, new PointF(pos.X + r - diameter / 2, pos.Y + (size.Height - diameter) / 2), diameter);
    }

    public override System.Drawing.Size Render(Graphics g, TableColumnWidth width) {
      // The cell always takes its suggested size and widens the column's real width to at least
      // that width; for example, 16 against 10 gives 16.
      size = ss;
      width.realwidth = Math.Max(width.realwidth, size.Width);
      return size;
    }
  }
}
