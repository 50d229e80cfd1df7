// Stand-in for Telerik Document Processing (RadPdfProcessing: Telerik.Windows.Documents.Fixed):
// a one-page document model whose PdfFormatProvider writes a small valid PDF with the block's text
// lines (images are counted, not embedded). Members called by 011_ControlsApp only.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows;
using System.Windows.Media;

namespace Telerik.Windows.Documents.Fixed.Model.ColorSpaces
{
    public class RgbColor { public byte R, G, B; public RgbColor(byte r, byte g, byte b) { R = r; G = g; B = b; } }
}
namespace Telerik.Windows.Documents.Fixed.Model.Editing.Flow
{
    public enum HorizontalAlignment { Left, Center, Right }
}
namespace Telerik.Windows.Documents.Fixed.Model
{
    public class RadFixedPage { public Size Size { get; set; } = new Size(595, 842); public List<string> Content { get; } = new List<string>(); }
    public class PageCollection : List<RadFixedPage> { public RadFixedPage AddPage() { var p = new RadFixedPage(); Add(p); return p; } }
    public class RadFixedDocument { public PageCollection Pages { get; } = new PageCollection(); }
}
namespace Telerik.Windows.Documents.Fixed.Model.Editing
{
    using Telerik.Windows.Documents.Fixed.Model;
    using Telerik.Windows.Documents.Fixed.Model.ColorSpaces;

    public class GraphicProperties { public RgbColor FillColor { get; set; } }
    public class Block
    {
        internal readonly List<string> Lines = new List<string> { "" };
        internal int Images;
        /// <summary>
        /// Alignment and indent are stored, but neither DrawBlock nor Export uses them, while
        /// Telerik lays out the block by them.
        /// </summary>
        public Flow.HorizontalAlignment HorizontalAlignment { get; set; }
        public double LeftIndent { get; set; }
        public void InsertLineBreak() => Lines.Add("");
        /// <summary>
        /// Family, style and weight are ignored and the text joins the last line, while Telerik
        /// applies the font to the text.
        /// </summary>
        public void InsertText(FontFamily family, FontStyle style, FontWeight weight, string text) => Lines[Lines.Count - 1] += text;
        public void InsertImage(Stream stream, double width, double height) => Images++;
    }
    public class FixedContentEditor
    {
        readonly RadFixedPage m_page;
        public FixedContentEditor(RadFixedPage page) { m_page = page; }
        public GraphicProperties GraphicProperties { get; } = new GraphicProperties();
        /// <summary>
        /// This draws nothing, while Telerik draws the rectangle with the editor's
        /// GraphicProperties.
        /// </summary>
        public void DrawRectangle(Rect rect) { }
        public void DrawBlock(Block block) => m_page.Content.AddRange(block.Lines);
    }
}
namespace Telerik.Windows.Documents.Fixed.FormatProviders.Pdf
{
    using Telerik.Windows.Documents.Fixed.Model;

    public class PdfFormatProvider
    {
        /// <summary>Writes each page with its text lines (Helvetica 12pt) as PDF 1.4.</summary>
        public void Export(RadFixedDocument document, Stream output)
        {
            var objs = new List<string> { "<< /Type /Catalog /Pages 2 0 R >>", null, "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>" };
            var kids = new List<string>();
            foreach (var page in document.Pages)
            {
                var sb = new StringBuilder("BT /F1 12 Tf 40 " + (int)(page.Size.Height - 40) + " Td 14 TL\n");
                foreach (var line in page.Content) sb.Append("(" + line.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)") + ") '\n");
                sb.Append("ET");
                objs.Add("<< /Length " + sb.Length + " >>\nstream\n" + sb + "\nendstream");
                objs.Add($"<< /Type /Page /Parent 2 0 R /MediaBox [0 0 {(int)page.Size.Width} {(int)page.Size.Height}] /Resources << /Font << /F1 3 0 R >> >> /Contents {objs.Count} 0 R >>");
                kids.Add(objs.Count + " 0 R");
            }
            objs[1] = "<< /Type /Pages /Kids [" + string.Join(" ", kids) + "] /Count " + kids.Count + " >>";
            var pdf = new StringBuilder("%PDF-1.4\n");
            var offsets = new List<int>();
            for (int i = 0; i < objs.Count; i++) { offsets.Add(pdf.Length); pdf.Append(i + 1).Append(" 0 obj\n").Append(objs[i]).Append("\nendobj\n"); }
            int xref = pdf.Length;
            pdf.Append("xref\n0 ").Append(objs.Count + 1).Append("\n0000000000 65535 f \n");
            foreach (var o in offsets) pdf.Append(o.ToString("D10")).Append(" 00000 n \n");
            pdf.Append("trailer\n<< /Size ").Append(objs.Count + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
            // Encoding.ASCII writes each non-ASCII character, such as an umlaut, as '?', while
            // Telerik's export keeps such characters.
            var bytes = Encoding.ASCII.GetBytes(pdf.ToString());
            output.Write(bytes, 0, bytes.Length);
        }
    }
}
