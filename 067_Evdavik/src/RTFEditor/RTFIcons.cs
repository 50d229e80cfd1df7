using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;

namespace RTFEditor
{
	/// <summary>
	/// The resources of the RTF editor's toolbar: the button images are not in the sources, so each is drawn from
	/// its name (bold, italic, underline, colours, alignments, super/subscript, bullets, indent).
	/// </summary>
	internal class RTFIcons : System.ComponentModel.ComponentResourceManager
	{
		public RTFIcons() : base(typeof(RTFEditor)) { }

		public override object GetObject(string name) => GetObject(name, null);

		public override object GetObject(string name, CultureInfo culture)
		{
			switch (name)
			{
				case "m_Bold.Image": return Letter("F", FontStyle.Bold);
				case "m_Italic.Image": return Letter("K", FontStyle.Italic);
				case "m_Underline.Image": return Letter("U", FontStyle.Underline);
				case "m_ForeColor.Image": return Icon(g => { Text(g, "A", FontStyle.Regular, 0, -2); g.FillRectangle(Brushes.Red, 2, 12, 12, 3); });
				case "m_BackColor.Image": return Icon(g => { g.FillRectangle(Brushes.Yellow, 1, 1, 14, 14); Text(g, "ab", FontStyle.Regular, 0, 0); });
				case "m_LeftAlign.Image": return Lines(new[] { 0, 0, 0, 0 }, new[] { 14, 9, 14, 9 });
				case "m_CenterAlign.Image": return Lines(new[] { 1, 3, 1, 3 }, new[] { 14, 10, 14, 10 });
				case "m_RightAlign.Image": return Lines(new[] { 1, 6, 1, 6 }, new[] { 14, 9, 14, 9 });
				case "m_SuperScript.Image": return Icon(g => { Text(g, "x", FontStyle.Regular, -2, 2); Small(g, "2", 9, -1); });
				case "m_SubScript.Image": return Icon(g => { Text(g, "x", FontStyle.Regular, -2, -1); Small(g, "2", 9, 7); });
				case "m_SimpleBullets.Image": return Icon(g => { for (int y = 2; y < 14; y += 5) { g.FillEllipse(Brushes.Black, 1, y, 3, 3); g.DrawLine(Pens.Black, 6, y + 1, 15, y + 1); } });
				case "m_indent.Image": return Icon(g => { Bars(g, 6); g.FillPolygon(Brushes.SteelBlue, new[] { new Point(0, 5), new Point(4, 8), new Point(0, 11) }); });
				case "m_unindent.Image": return Icon(g => { Bars(g, 6); g.FillPolygon(Brushes.SteelBlue, new[] { new Point(4, 5), new Point(0, 8), new Point(4, 11) }); });
				default: return null;
			}
		}

		delegate void Painter(Graphics g);
		static Bitmap Icon(Painter paint)
		{
			var bmp = new Bitmap(16, 16);
			using (Graphics g = Graphics.FromImage(bmp))
			{
				g.SmoothingMode = SmoothingMode.AntiAlias;
				paint(g);
			}
			return bmp;
		}
		static void Text(Graphics g, string s, FontStyle style, int dx, int dy)
		{
			using (var f = new Font(FontFamily.GenericSerif, 11, style, GraphicsUnit.Pixel))
				g.DrawString(s, f, Brushes.Black, new RectangleF(dx, dy, 16, 16), new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center });
		}
		static void Small(Graphics g, string s, int x, int y)
		{
			using (var f = new Font(FontFamily.GenericSansSerif, 7, FontStyle.Regular, GraphicsUnit.Pixel)) g.DrawString(s, f, Brushes.Blue, x, y);
		}
		static Bitmap Letter(string s, FontStyle style) => Icon(g => Text(g, s, style, 0, 0));
		static Bitmap Lines(int[] left, int[] width) => Icon(g =>
		{
			for (int i = 0; i < left.Length; i++) g.DrawLine(Pens.Black, left[i] + 1, 3 + 3 * i, left[i] + width[i], 3 + 3 * i);
		});
		static void Bars(Graphics g, int left)
		{
			for (int y = 3; y < 14; y += 3) g.DrawLine(Pens.Black, left, y, 15, y);
		}
	}
}
