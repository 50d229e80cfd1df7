/*
 * Builds WordprocessingML elements with the Open XML SDK: bookmark markers, titled or empty
 * paragraphs, page breaks, and paragraph or run properties that carry a font, a size and
 * flag-based formatting. The methods return detached elements that callers combine and append to a
 * document body. All numbers are written with the invariant culture, so the XML does not depend on
 * the thread culture.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Wordprocessing;

namespace RiskExport.WordGenerator
{
    class Bookmark
    {
        /// <summary>
        /// A start and an end marker form one bookmark only when both are created with the same id,
        /// so callers must pass the same value to Start and End.
        /// </summary>
        public static BookmarkStart Start(string name, int id) => new BookmarkStart
        {
            Name = name,
            Id = id.ToString(CultureInfo.InvariantCulture)
        };

        public static BookmarkEnd End(int id) => new BookmarkEnd
        {
            Id = id.ToString(CultureInfo.InvariantCulture)
        };
    }
    static class Structural
    {
        /// <summary>
        /// The title goes into a single run with no run properties, so the paragraph style named by
        /// styleId alone decides how it looks.
        /// </summary>
        public static Paragraph GenerateParagraph(string styleId, string title)
        {
            return new Paragraph(new[] { CreateRun(null, title) })
            {
                ParagraphProperties = CreateParagraphProperties(styleId)
            };
        }

        /// <summary>
        /// A paragraph with no runs renders as one blank line.
        /// </summary>
        public static Paragraph GenerateLineBreak()
        {
            return new Paragraph();
        }

        /// <summary>
        /// The page break is a break element of type Page inside a run. The paragraph gets empty
        /// properties, so it uses the default paragraph style.
        /// </summary>
        public static Paragraph GeneratePageBreak()
        {
            return new Paragraph(new[] { new Run(new[] { new Break { Type = BreakValues.Page } }) })
            {
                ParagraphProperties = new ParagraphProperties()
            };
        }

        public static ParagraphProperties CreateParagraphProperties(string styleId)
        {
            ParagraphStyleId paragraphStyleId = new ParagraphStyleId() { Val = styleId };
            return new ParagraphProperties() { ParagraphStyleId = paragraphStyleId };
        }

        /// <summary>
        /// Builds the font, size and format properties first, then adds alignment to the same
        /// properties object.
        /// </summary>
        public static ParagraphProperties CreateParagraphProperties(string font, int size, Format format, JustificationValues justification)
        {
            var p = CreateParagraphProperties(font, size, format);
            p.Justification = new Justification { Val = justification };
            return p;
        }

        /// <summary>
        /// The settings go into the paragraph mark's run properties, so they format the mark itself
        /// and not the runs inside the paragraph. Size is in half-points, so 24 gives "24", which
        /// is 12 pt. Format flags combine: Bold | Underline (value 5) adds the bold pair and the
        /// underline, but no italic elements.
        /// </summary>
        public static ParagraphProperties CreateParagraphProperties(string font, int size, Format format)
        {
            RunFonts runFonts1 = new RunFonts() { Ascii = font, HighAnsi = font, ComplexScript = font };
            FontSize fontSize = new FontSize() { Val = size.ToString(CultureInfo.InvariantCulture) };
            FontSizeComplexScript fontSizeCS = new FontSizeComplexScript() { Val = size.ToString(CultureInfo.InvariantCulture) };
            // The fonts are passed to the constructor so they are the first child, ahead of the
            // elements appended below.
            var paragraphMarkRunProperties1 = new ParagraphMarkRunProperties(runFonts1);

            if (format.HasFlag(Format.Bold))
            {
                Bold bold = new Bold() { Val = true };
                BoldComplexScript boldComplex = new BoldComplexScript() { Val = true };

                paragraphMarkRunProperties1.Append(bold, boldComplex);
            }

            if (format.HasFlag(Format.Italic))
            {
                Italic italic = new Italic() { Val = true };
                ItalicComplexScript italicComplex = new ItalicComplexScript() { Val = true };

                paragraphMarkRunProperties1.Append(italic, italicComplex);
            }

            // Size elements are appended after bold and italic and before underline, keeping the
            // child order the schema expects for run properties.
            paragraphMarkRunProperties1.Append(fontSize, fontSizeCS);

            if (format.HasFlag(Format.Underline))
            {
                Underline underline = new Underline();
                paragraphMarkRunProperties1.Append(underline);
            }

            var paragraphProperties = new ParagraphProperties()
            {
                ParagraphMarkRunProperties = paragraphMarkRunProperties1
            };

            return paragraphProperties;
        }

        /// <summary>
        /// Unlike the paragraph variant, this sets no bold, italic or underline. The fonts and
        /// sizes are assigned through typed properties and not appended as children.
        /// </summary>
        public static RunProperties CreateRunProperties(string font, int size)
        {
            RunFonts runFonts1 = new RunFonts() { Ascii = font, HighAnsi = font, ComplexScript = font };
            FontSize fontSize = new FontSize() { Val = size.ToString(CultureInfo.InvariantCulture) };
            FontSizeComplexScript fontSizeCS = new FontSizeComplexScript() { Val = size.ToString(CultureInfo.InvariantCulture) };

            var runProperties = new RunProperties()
            {
                RunFonts = runFonts1,
                FontSize = fontSize,
                FontSizeComplexScript = fontSizeCS
            };
            
            return runProperties;
        }

        /// <summary>
        /// runProperties may be null. GenerateParagraph passes null, which leaves the run without a
        /// properties element.
        /// </summary>
        private  static Run CreateRun(RunProperties runProperties, string text)
        {
            return new Run(new[] { new Text { Text = text } })
            {
                RunProperties = runProperties
            };
        }

        /// <summary>
        /// Each member is a distinct power of two, so HasFlag tests each one separately. None (0)
        /// adds no formatting elements.
        /// </summary>
        [Flags]
        public enum Format
        {
            None = 0,
            Bold = 1,
            Italic = 2,
            Underline = 4
        }
    }
}
