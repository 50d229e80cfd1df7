/*
 * Adds corner points to Rectangle and RectangleF as extension methods.
 */
using System.Drawing;

public static class RectExtension
{
  /// <summary>
  /// Right and Bottom are X + Width and Y + Height, so for Rectangle(0,0,10,5) BottomRight returns
  /// (10,5), one past the last pixel.
  /// </summary>
  public static Point TopLeft(this Rectangle r)
  {
    return new Point(r.Left, r.Top);
  }

  public static Point TopRight(this Rectangle r)
  {
    return new Point(r.Right, r.Top);
  }

  public static Point BottomLeft(this Rectangle r)
  {
    return new Point(r.Left, r.Bottom);
  }

  public static Point BottomRight(this Rectangle r)
  {
    return new Point(r.Right, r.Bottom);
  }

  public static PointF TopLeft(this RectangleF r)
  {
    return new PointF(r.Left, r.Top);
  }

  public static PointF TopRight(this RectangleF r)
  {
    return new PointF(r.Right, r.Top);
  }

  public static PointF BottomLeft(this RectangleF r)
  {
    return new PointF(r.Left, r.Bottom);
  }

  public static PointF BottomRight(this RectangleF r)
  {
    return new PointF(r.Right, r.Bottom);
  }
}
