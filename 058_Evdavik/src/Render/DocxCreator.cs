/*
 * Exports a report to Word: NewFile asks for the target path, and CreateDocument draws each
 * statement of the report onto a white bitmap. It stores each bitmap as a PNG image part and
 * appends an inline picture referring to it, one paragraph per statement. ShowDocx opens the
 * written file. NewFile, or setting FileName, must come before CreateDocument.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;
using DW = DocumentFormat.OpenXml.Drawing.Wordprocessing;
using A = DocumentFormat.OpenXml.Drawing;
using PIC = DocumentFormat.OpenXml.Drawing.Pictures;

namespace Evdavik.Render
{
    /// <summary>
    /// Writes a rendered report as a Word document (.docx): each statement as a picture of its
    /// screen drawing, one paragraph each (Word export).
    /// </summary>
    public class DocxCreator
    {
        private readonly Report m_report;
        public string FileName { get; set; }

        public DocxCreator(Report r) { m_report = r; }

        /// <summary>Asks for the file to write; false when cancelled.</summary>
        public bool NewFile()
        {
            using (var d = new SaveFileDialog { Filter = "Word (*.docx)|*.docx", DefaultExt = ".docx", AddExtension = true })
            {
                // FileName stays as it was when the dialog is cancelled.
                if (d.ShowDialog() != DialogResult.OK) return false;
                FileName = d.FileName;
                return true;
            }
        }

        public void CreateDocument()
        {
            using (var doc = WordprocessingDocument.Create(FileName, WordprocessingDocumentType.Document))
            {
                var main = doc.AddMainDocumentPart();
                var body = new W.Body();
                main.Document = new W.Document(body);
                uint id = 1;
                foreach (var s in m_report.Statements())
                {
                    var size = s.size;
                    // A statement with less than one pixel of width or height gets no picture and
                    // uses up no id.
                    if (size.Width < 1 || size.Height < 1) continue;
                    // Sizes are rounded up, so the whole drawing fits: 300.2 by 120.7 becomes a
                    // 301 by 121 bitmap.
                    using (var bmp = new Bitmap((int)Math.Ceiling(size.Width), (int)Math.Ceiling(size.Height)))
                    {
                        using (var g = Graphics.FromImage(bmp))
                        {
                            // A new bitmap starts transparent; the white fill gives the picture a
                            // solid background.
                            g.Clear(Color.White);
                            s.Draw(g, 0, true);
                        }
                        var part = main.AddImagePart(ImagePartType.Png);
                        using (var ms = new MemoryStream())
                        {
                            bmp.Save(ms, ImageFormat.Png);
                            // FeedData reads from the stream's current position, which after Save
                            // is at its end.
                            ms.Position = 0;
                            part.FeedData(ms);
                        }
                        // The relationship id links the picture to its image part, and id counts
                        // up so each drawing gets its own number.
                        body.Append(new W.Paragraph(new W.Run(Picture(main.GetIdOfPart(part), id++, bmp.Width, bmp.Height))));
                    }
                }
                main.Document.Save();
            }
        }

        public void ShowDocx() => Process.Start(FileName);

        private static W.Drawing Picture(string relId, uint id, int width, int height)
        {
            // 96 dpi pixels to EMU; wider than the 16 cm text column is scaled down.
            long cx = width * 9525L, cy = height * 9525L, max = 5760000L;
            // For example, 800 by 400 pixels gives 7,620,000 by 3,810,000 EMU, which is scaled to
            // 5,760,000 by 2,880,000 to keep the aspect ratio. The products are computed in long
            // because they exceed the int range.
            if (cx > max) { cy = cy * max / cx; cx = max; }
            return new W.Drawing(new DW.Inline(
                new DW.Extent { Cx = cx, Cy = cy },
                new DW.DocProperties { Id = id, Name = "Bild " + id },
                new A.Graphic(new A.GraphicData(
                    new PIC.Picture(
                        new PIC.NonVisualPictureProperties(new PIC.NonVisualDrawingProperties { Id = id, Name = "Bild" + id + ".png" }, new PIC.NonVisualPictureDrawingProperties()),
                        new PIC.BlipFill(new A.Blip { Embed = relId }, new A.Stretch(new A.FillRectangle())),
                        new PIC.ShapeProperties(new A.Transform2D(new A.Offset { X = 0, Y = 0 }, new A.Extents { Cx = cx, Cy = cy }), new A.PresetGeometry(new A.AdjustValueList()) { Preset = A.ShapeTypeValues.Rectangle })))
                { Uri = "http://schemas.openxmlformats.org/drawingml/2006/picture" }))
            { DistanceFromTop = 0U, DistanceFromBottom = 0U, DistanceFromLeft = 0U, DistanceFromRight = 0U });
        }
    }
}
