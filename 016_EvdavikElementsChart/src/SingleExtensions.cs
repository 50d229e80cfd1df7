/*
 * Checks that a float is neither NaN nor infinite, and that points, sizes and rectangles have only
 * such values in every component.
 */
using System.Drawing;

namespace Evdavik.Elements.Chart
{
    static class SingleExtensions
    {
        public static bool IsValid(this RectangleF r) => r.Location.IsValid() & r.Size.IsValid();
        public static bool IsValid(this float r) => !float.IsNaN(r) & !float.IsInfinity(r);
        public static bool IsValid(this PointF r) => r.X.IsValid() & r.Y.IsValid();
        public static bool IsValid(this SizeF r) => r.Width.IsValid() & r.Height.IsValid();
    }
}
