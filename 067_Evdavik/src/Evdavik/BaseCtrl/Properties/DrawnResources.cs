using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Resources;

namespace Evdavik.BaseCtrl.Properties
{
	/// <summary>
	/// The images of the base controls' resources (Resources.Designer.cs). The image files are not in the sources,
	/// so each image is drawn from its name: plus/minus and expand/collapse buttons, the bold ("Fett") toolbar icon.
	/// </summary>
	internal class DrawnResources : ResourceManager
	{
		public override object GetObject(string name) => GetObject(name, null);

		public override object GetObject(string name, CultureInfo culture)
		{
			switch (name)
			{
				case "plus": return Sign(9, true, false);
				case "minus": return Sign(9, false, false);
				case "CollapsePlus": case "expand_small": return Sign(13, true, true);
				case "CollapseMinus": case "collapse_small": return Sign(13, false, true);
				case "expand_large": return Sign(16, true, true);
				case "collapse_large": return Sign(16, false, true);
				case "collapsed": return Triangle(false);
				case "expanded": return Triangle(true);
				case "Fett": case "boldhs": return Bold();
				default: return null;
			}
		}

		/// <summary>A square button with "+" or "-", round or square.</summary>
		static Bitmap Sign(int size, bool plus, bool round)
		{
			var bmp = new Bitmap(size, size);
			using (Graphics g = Graphics.FromImage(bmp))
			{
				g.SmoothingMode = round ? SmoothingMode.AntiAlias : SmoothingMode.None;
				var r = new Rectangle(0, 0, size - 1, size - 1);
				if (round)
				{
					g.FillEllipse(Brushes.White, r);
					g.DrawEllipse(Pens.DimGray, r);
				}
				else
				{
					g.FillRectangle(Brushes.White, r);
					g.DrawRectangle(Pens.Gray, r);
				}
				int m = size / 2, d = size / 4;
				g.DrawLine(Pens.Black, d, m, size - 1 - d, m);
				if (plus) g.DrawLine(Pens.Black, m, d, m, size - 1 - d);
			}
			return bmp;
		}

		static Bitmap Triangle(bool down)
		{
			var bmp = new Bitmap(16, 16);
			using (Graphics g = Graphics.FromImage(bmp))
			{
				g.SmoothingMode = SmoothingMode.AntiAlias;
				PointF[] p = down ? new[] { new PointF(3, 5), new PointF(13, 5), new PointF(8, 11) } : new[] { new PointF(5, 3), new PointF(11, 8), new PointF(5, 13) };
				g.FillPolygon(Brushes.DimGray, p);
			}
			return bmp;
		}

		static Bitmap Bold()
		{
			var bmp = new Bitmap(16, 16);
			using (Graphics g = Graphics.FromImage(bmp))
			using (var f = new Font(FontFamily.GenericSerif, 10, FontStyle.Bold, GraphicsUnit.Pixel))
			{
				g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
				g.DrawString("F", f, Brushes.Black, new RectangleF(0, 0, 16, 16), new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center });
			}
			return bmp;
		}
	}
}
