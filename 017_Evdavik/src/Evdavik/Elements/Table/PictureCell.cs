/*
 * Draws a table cell as its image centred in the padded area and sizes it to the image plus
 * padding, falling back to the base text cell when there is no image.
 */
using System;
using System.Drawing;

namespace Evdavik.Elements.Table
{
	/// <summary>A table cell showing a picture (centred); its text stands for it in HTML, text and Excel output.</summary>
	public class PictureCell : TableCell
	{
		protected Image image;

		public PictureCell(Image image, string text) : base(text)
		{
			this.image = image;
		}

		public override void DrawCell(TableCellDraw tcd)
		{
			tcd.DrawBackground();
			RectangleF r = tcd.PaddedRectangle;
			if (image != null)
				tcd.graphics.DrawImage(image, r.Left + (r.Width - image.Width) / 2, r.Top + (r.Height - image.Height) / 2, image.Width, image.Height);
		}

		public override Size Render(Graphics g, TableColumnWidth width)
		{
			// The width is the image width plus both paddings plus 1; for example 32 + 2 + 2 + 1 =
			// 37.
			size = image == null ? base.Render(g, width) : new Size(image.Width + LeftPadding + RightPadding + 1, image.Height + TopPadding + BottomPadding);
			// A fixed column width wins; otherwise the column grows to its widest cell and this
			// cell takes that width.
			if (width.fixedwidth > 0) size.Width = width.fixedwidth;
			else size.Width = width.realwidth = Math.Max(width.realwidth, size.Width);
			return size;
		}
	}
}
