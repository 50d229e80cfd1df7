/*
 * A table cell that paints its background and any of its four border pens, then a 2-unit
 * horizontal line across its middle in the color of RenderLineChart.colors[colorindex]. For HTML
 * output the same drawing goes into a bitmap, referenced by an img tag and added to the HtmlOutput
 * image list under a generated file name.
 */
using System;
using System.Linq;
using System.Drawing;
using Evdavik.Elements.Table;
using System.Drawing.Imaging;

namespace Evdavik.Render
{
    public class LineCell : TableCell
    {
        protected int colorindex;

        public LineCell(int colorindex) => this.colorindex = colorindex;

        public override void CreateHTML(int width, HtmlOutput ho)
        {
            var pos = new Point(0, 0);
            var bitmap = new Bitmap(this.width, this.height);
            string fileName = ho.CreateFileName();
            ho.htmltext.Append(HtmlString(width));
            Graphics graphics = Graphics.FromImage(bitmap);
            Draw(graphics, pos);
            ho.htmltext.Append(string.Format("<img src=\"{0}\" width=\"{1}\" height=\"{2}\">", fileName, bitmap.Width, bitmap.Height));
            var htmlImage = new HtmlImage()
            {
                filename = fileName,
                image = bitmap
            };
            ho.images.Add(htmlImage);
            graphics.Dispose();
        }

        public override void Draw(Graphics g, Point pos)
        {
            var rect = new RectangleF((float)pos.X, (float)pos.Y, (float)size.Width, (float)size.Height);
            if (brush == null)
                throw new InvalidOperationException("No Default Brush in Table");
            g.FillRectangle(brush, rect.X, rect.Y, rect.Width, rect.Height);
            if (TopFrame != null)
                g.DrawLine(TopFrame, rect.X, rect.Y, rect.Right, rect.Y);
            if (LeftFrame != null)
                g.DrawLine(LeftFrame, rect.X, rect.Y, rect.X, rect.Bottom);
            if (RightFrame != null)
                g.DrawLine(RightFrame, rect.Right, rect.Y, rect.Right, rect.Bottom);
            if (BottomFrame != null)
                g.DrawLine(BottomFrame, rect.X, rect.Bottom, rect.Right, rect.Bottom);
            // The pen is cloned so setting its width leaves the entry in the colors array
            // unchanged; the line is inset 2 units from each side.
            using var pen = (Pen)RenderLineChart.colors[colorindex].Clone();
            pen.Width = 2f;
            g.DrawLine(pen, rect.X + 2f, rect.Y + rect.Height / 2f, rect.Right - 2f, rect.Y + rect.Height / 2f);
        }

        public override System.Drawing.Size Render(System.Drawing.Graphics g, TableColumnWidth width)
        {
            // Only widens the column to at least 20 units; the cell's size is returned as it is.
            width.realwidth = Math.Max(width.realwidth, 20);
            return size;
        }
    }
}
