/*
 * Draws the editor's 16x16 toolbar images in code and exposes them as static properties. The
 * nested resource manager resolves an image name by reflecting on those properties, so each lookup
 * runs the getter and paints a new bitmap. Icon supplies the bitmap, anti-aliasing, a black pen
 * and a steel-blue brush, then disposes the drawing objects. TwoBoxes, which most of the icons
 * use, fills two rectangles and draws one line.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Resources;

namespace Evdavik.Graph.Properties
{
	/// <summary>
	/// Toolbar images of the graph editor. The image files are not in the sources, so each 16x16 icon is drawn
	/// here from what its name shows (align edges, same size, spacing, centring, pointer, zoom).
	/// </summary>
	internal static class Resources
	{
		/// <summary>Looks images up by property name (e.g. a tool definition's Image "Pointer").</summary>
		internal static ResourceManager ResourceManager { get; } = new ImageResourceManager();

		class ImageResourceManager : ResourceManager
		{
			/// <summary>
			/// Forwards with a null culture; the culture plays no part in the lookup.
			/// </summary>
			public override object GetObject(string name) => GetObject(name, null);
			/// <summary>
			/// Finds a static property of Resources with exactly this name, public or not, and
			/// returns its value; an unknown name yields null because GetProperty returns null and
			/// the ?. skips GetValue.
			/// </summary>
			public override object GetObject(string name, CultureInfo culture) =>
				typeof(Resources).GetProperty(name, System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public)?.GetValue(null, null);
		}

		delegate void Painter(Graphics g, Pen p, Brush b);
		/// <summary>
		/// The returned bitmap belongs to the caller; only the Graphics, pen and brush are disposed
		/// once paint has run.
		/// </summary>
		static Bitmap Icon(Painter paint)
		{
			var bmp = new Bitmap(16, 16);
			using (Graphics g = Graphics.FromImage(bmp))
			using (Pen p = new Pen(Color.Black))
			using (Brush b = new SolidBrush(Color.SteelBlue))
			{
				// Set before paint so every shape the painter draws is smoothed.
				g.SmoothingMode = SmoothingMode.AntiAlias;
				paint(g, p, b);
			}
			return bmp;
		}
		/// <summary>
		/// The boxes are filled before the line, so the line stays visible where it crosses a box.
		/// </summary>
		static Bitmap TwoBoxes(RectangleF a, RectangleF b, PointF l1, PointF l2) => Icon((g, p, br) =>
		{
			g.FillRectangle(br, a);
			g.FillRectangle(br, b);
			g.DrawLine(p, l1, l2);
		});

		/// <summary>
		/// Each access paints a new bitmap. Here both boxes start at x=3, with widths 10 and 6, so
		/// they share a left edge; the guide line runs down x=1 from y 0 to 15.
		/// </summary>
		internal static Bitmap AlignObjectsLeftHS => TwoBoxes(new RectangleF(3, 2, 10, 4), new RectangleF(3, 9, 6, 4), new PointF(1, 0), new PointF(1, 15));
		internal static Bitmap AlignObjectsRightHS => TwoBoxes(new RectangleF(3, 2, 10, 4), new RectangleF(7, 9, 6, 4), new PointF(14, 0), new PointF(14, 15));
		internal static Bitmap AlignObjectsTopHS => TwoBoxes(new RectangleF(2, 3, 4, 10), new RectangleF(9, 3, 4, 6), new PointF(0, 1), new PointF(15, 1));
		internal static Bitmap AlignObjectsBottomHS => TwoBoxes(new RectangleF(2, 3, 4, 10), new RectangleF(9, 7, 4, 6), new PointF(0, 14), new PointF(15, 14));
		internal static Bitmap AlignObjectsCenteredHorizontalHS => TwoBoxes(new RectangleF(2, 2, 12, 4), new RectangleF(4, 9, 8, 4), new PointF(8, 0), new PointF(8, 15));
		internal static Bitmap AlignObjectsCenteredVerticalHS => TwoBoxes(new RectangleF(2, 2, 4, 12), new RectangleF(9, 4, 4, 8), new PointF(0, 8), new PointF(15, 8));
		internal static Bitmap MakeSameWidth => TwoBoxes(new RectangleF(2, 2, 12, 4), new RectangleF(2, 9, 12, 5), new PointF(2, 7), new PointF(14, 7));
		internal static Bitmap MakeSameHeight => TwoBoxes(new RectangleF(2, 2, 4, 12), new RectangleF(9, 2, 5, 12), new PointF(7, 2), new PointF(7, 14));
		internal static Bitmap MakeSameSize => TwoBoxes(new RectangleF(1, 1, 6, 6), new RectangleF(9, 9, 6, 6), new PointF(1, 15), new PointF(15, 1));
		internal static Bitmap HorizontalSpacingEqual => TwoBoxes(new RectangleF(1, 4, 4, 8), new RectangleF(11, 4, 4, 8), new PointF(6, 8), new PointF(10, 8));
		internal static Bitmap HorizontalSpacingLess => TwoBoxes(new RectangleF(3, 4, 4, 8), new RectangleF(9, 4, 4, 8), new PointF(7, 8), new PointF(9, 8));
		internal static Bitmap HorizontalSpacingMore => TwoBoxes(new RectangleF(0, 4, 3, 8), new RectangleF(13, 4, 3, 8), new PointF(4, 8), new PointF(12, 8));
		internal static Bitmap VerticalSpacingEqual => TwoBoxes(new RectangleF(4, 1, 8, 4), new RectangleF(4, 11, 8, 4), new PointF(8, 6), new PointF(8, 10));
		internal static Bitmap VerticalSpacingLess => TwoBoxes(new RectangleF(4, 3, 8, 4), new RectangleF(4, 9, 8, 4), new PointF(8, 7), new PointF(8, 9));
		internal static Bitmap VerticalSpacingMore => TwoBoxes(new RectangleF(4, 0, 8, 3), new RectangleF(4, 13, 8, 3), new PointF(8, 4), new PointF(8, 12));
		/// <summary>
		/// The zero-size second rectangle covers no pixels, so only the 6x6 box centred at 8 and
		/// the guide line show.
		/// </summary>
		internal static Bitmap CenterHorizontal => TwoBoxes(new RectangleF(5, 5, 6, 6), new RectangleF(0, 0, 0, 0), new PointF(0, 8), new PointF(15, 8));
		internal static Bitmap CenterVertical => TwoBoxes(new RectangleF(5, 5, 6, 6), new RectangleF(0, 0, 0, 0), new PointF(8, 0), new PointF(8, 15));
		internal static Bitmap Pointer => Icon((g, p, b) =>
		{
			// The seven points form the arrow outline, which is filled white first and then
			// outlined with the black pen.
			PointF[] arrow = { new PointF(3, 1), new PointF(3, 13), new PointF(6, 10), new PointF(9, 15), new PointF(11, 14), new PointF(8, 9), new PointF(12, 9) };
			g.FillPolygon(Brushes.White, arrow);
			g.DrawPolygon(p, arrow);
		});
		internal static Bitmap ZoomToolIcon => Icon((g, p, b) =>
		{
			g.DrawEllipse(p, 1, 1, 9, 9);
			// The handle uses its own 2-pixel pen, disposed after this one line.
			using (Pen handle = new Pen(Color.Black, 2)) g.DrawLine(handle, 9, 9, 14, 14);
			// The plus sign crosses at 5.5, the circle's centre (1 + 9 / 2).
			g.DrawLine(p, 3, 5.5f, 8, 5.5f);
			g.DrawLine(p, 5.5f, 3, 5.5f, 8);
		});
	}
}
