/*
 * Paints label text turned to read bottom to top, drawn in black.
 */
using System.Drawing;
using System.Windows;
using System.Windows.Forms;

namespace norlebex.Holding
{
	public class VerticalLabel:System.Windows.Forms.Label
	{
		protected override void OnPaint(PaintEventArgs e)
		{
			e.Graphics.TranslateTransform(0,Height);
			e.Graphics.RotateTransform(-90);
			// Width and height swap in the rectangle because the axes are rotated.
			using (StringFormat format = new StringFormat(){Alignment = StringAlignment.Near, LineAlignment = StringAlignment.Center})
				e.Graphics.DrawString(Text, Font, Brushes.Black, new System.Drawing.RectangleF(0,0,this.Height,this.Width), format);
			// Undoes both transforms in reverse order, restoring the original coordinates.
			e.Graphics.RotateTransform(90);
			e.Graphics.TranslateTransform(0,-Height);
		}
	}
}
