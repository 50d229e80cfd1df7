/*
 * A ResourceManager that answers only the key "toolImages.ImageStream" and returns null for any
 * other name. For that key it draws six 22x22 32-bit icons in code into an ImageList and returns
 * its ImageStream. Icon gives each icon a lime-cleared bitmap, and the helper painters Lines, Plus
 * and Arrow draw onto it. The order of the Add calls fixes each image's index.
 */
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.Windows.Forms;

namespace Evdavik.Elements.Table
{
	/// <summary>
	/// The resources of TableTools: its 22x22 button images (add, delete, insert after, insert before, move down,
	/// move up). The image file is not in the sources, so the images are drawn.
	/// </summary>
	internal class TableToolsIcons : ResourceManager
	{
		public override object GetObject(string name) => GetObject(name, null);

		public override object GetObject(string name, CultureInfo culture)
		{
			if (name != "toolImages.ImageStream") return null;
			var list = new ImageList { ImageSize = new Size(22, 22), ColorDepth = ColorDepth.Depth32Bit };
			{
				list.Images.Add(Icon(g => { Lines(g, 8); Plus(g, Brushes.Green); }));
				list.Images.Add(Icon(g => { Lines(g, 8); g.FillRectangle(Brushes.Red, 12, 15, 8, 3); }));
				list.Images.Add(Icon(g => { Lines(g, 3); g.FillRectangle(Brushes.Green, 3, 15, 16, 3); }));
				list.Images.Add(Icon(g => { g.FillRectangle(Brushes.Green, 3, 3, 16, 3); Lines(g, 9); }));
				list.Images.Add(Icon(g => Arrow(g, false)));
				list.Images.Add(Icon(g => Arrow(g, true)));
				return list.ImageStream;
			}
		}

		delegate void Painter(Graphics g);
		static Bitmap Icon(Painter paint)
		{
			var bmp = new Bitmap(22, 22);
			using (Graphics g = Graphics.FromImage(bmp))
			{
				g.Clear(Color.Lime);
				paint(g);
			}
			return bmp;
		}
		static void Lines(Graphics g, int top)
		{
			// With top 8 the bars start at y 8, 12 and 16, and with top 3 at y 3, 7 and 11; each
			// is 16 px wide and 2 px high.
			for (int y = top; y < top + 9; y += 4) g.FillRectangle(Brushes.Gray, 3, y, 16, 2);
		}
		static void Plus(Graphics g, Brush b)
		{
			// The horizontal bar alone, in red, is the delete icon's minus sign.
			g.FillRectangle(b, 12, 15, 8, 3);
			g.FillRectangle(b, 14, 13, 3, 8);
		}
		static void Arrow(Graphics g, bool up)
		{
			// The up arrow's tip is at y 3 and the down arrow's tip at y 19, and both share the
			// base at y 11.
			PointF[] p = up ? new[] { new PointF(11, 3), new PointF(18, 11), new PointF(4, 11) } : new[] { new PointF(11, 19), new PointF(18, 11), new PointF(4, 11) };
			g.FillPolygon(Brushes.SteelBlue, p);
			// The 7 px stem runs from y 11 to 18 under the up arrow, and from y 4 to 11 above the
			// down arrow.
			g.FillRectangle(Brushes.SteelBlue, 8, up ? 11 : 4, 6, 7);
		}
	}
}
