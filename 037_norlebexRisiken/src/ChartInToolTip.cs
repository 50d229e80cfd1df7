/*
 * Owner-drawn tooltip that shows a chart image from the control's BaseSchwankungLine Tag inside a
 * gray border and wheat background. Popup builds the image only to size the tooltip and stores
 * that size. Draw builds it again, paints it, and moves the window using the stored size, so it
 * relies on Popup having run first.
 */
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using norlebex.Risiken.Schwankungen;

namespace norlebex.Risiken
{
	public class ChartInToolTip : ToolTip
	{
		public const int PADDING = 3;
		public const int BORDER_THICKNESS = 1;

		private Size ttSize;

		public ChartInToolTip(IContainer container) : base(container)
		{
			OwnerDraw = true;
			Popup += ChartInToolTip_Popup;
			Draw += ChartInToolTip_Draw;
		}

		private static Brush myBorderBrush = Brushes.LightGray;
		private static Brush myBackColorBrush = Brushes.Wheat;

		private void ChartInToolTip_Popup(object sender, PopupEventArgs e)
		{
			var control = e.AssociatedControl;

			var schwankungsHelfer = control.Tag as BaseSchwankungLine;
			// Tooltip text "true" passes the helper itself as the scaling basis, otherwise null;
			// without a helper or image the default size stays.
			var image = schwankungsHelfer?.CreateBigImage(this.GetToolTip(control) == "true" ? schwankungsHelfer : null);

			if (image == null)
				return;

			// set the size of the tooltip
			e.ToolTipSize = new Size(image.Width + (2 * (PADDING + BORDER_THICKNESS)), image.Height + (2 * (PADDING + BORDER_THICKNESS)));
			image.Dispose();
			// Kept so Draw can position the window with the same size.
			ttSize = e.ToolTipSize;
		}

		private void ChartInToolTip_Draw(object sender, DrawToolTipEventArgs e)
		{
			var control = e.AssociatedControl;
			var schwankungsHelfer = control.Tag as BaseSchwankungLine;
			var image = schwankungsHelfer?.CreateBigImage(this.GetToolTip(control) == "true" ? schwankungsHelfer : null);

			if (image != null)
			{
				// draw the background border
				e.Graphics.CompositingQuality = CompositingQuality.HighQuality;
				// Gray fills the whole bounds; the wheat inset by 1 pixel leaves it as the border,
				// and the image sits 4 pixels in.
				e.Graphics.FillRectangle(myBorderBrush, e.Bounds);

				// draw the background
				e.Graphics.FillRectangle(myBackColorBrush, Rectangle.Inflate(e.Bounds, -BORDER_THICKNESS, -BORDER_THICKNESS));

				// draw the image
				e.Graphics.DrawImage(image, Rectangle.Inflate(e.Bounds, -(PADDING + BORDER_THICKNESS), -(PADDING + BORDER_THICKNESS)));
				image.Dispose();
			}

			// Positionierung
			((ToolTip)sender).ToolTipPositioning(e.AssociatedControl, ttSize);
		}
	}
}
