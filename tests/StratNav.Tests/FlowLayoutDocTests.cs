/*
 * Lays out and draws small flow documents on GDI+ bitmaps and checks the resulting geometry. The
 * tests cover scripts beside a base, stacked matrix rows, hit testing, parsing of sub and super
 * tags, baselines in nested lines, and word wrapping. Each test first builds its content:
 * BeginParagraph, the elements, then EndParagraph. It then calls Layout with a FlowLayout over a
 * Graphics and a width. Only after that does it read Location and Size or call Draw, because
 * layout is what fills the positions.
 */
using System;
using System.Drawing;
using System.Linq;
using Evdavik.FlowLayoutDoc;
using Xunit;

namespace StratNav.Tests
{
    public class FlowLayoutDocTests
    {
        // x with superscript 2 and subscript i, as the XmlDocFlowParser builds it (Format + FontScaler).
        static BaseOffsetElement Script(CellFormat cf) => new BaseOffsetElement
        {
            Format = cf, Scaler = new FontScaler(),
            Main = new FlowTextElement("x", new CellFormat(cf)),
            Upper = new FlowTextElement("2", new CellFormat(cf)),
            Lower = new FlowTextElement("i", new CellFormat(cf)),
        };

        [Fact]
        public void FormulaParagraphLaysOutScriptsBesideBaseAndDraws()
        {
            var cf = new CellFormat();
            var doc = new FlowLayoutDocument();
            doc.BeginParagraph();
            doc.AddText("a = ", cf, false);
            var boe = Script(cf);
            doc.AddElement(boe);
            doc.EndParagraph();

            using (var bmp = new Bitmap(300, 100))
            using (var g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                // Layout comes before Draw because drawing uses the positions and sizes that
                // layout assigns.
                doc.Layout(new FlowLayout(g, 300, false));
                doc.Draw(g);

                // scripts are scaled to 80 % and sit right of the base, superscript above subscript
                Assert.Equal(cf.Font.SizeInPoints * 0.8f, boe.Upper.Format.Font.SizeInPoints, 3);
                // The superscript starts exactly at the base's right edge.
                Assert.Equal(boe.Main.Location.X + boe.Main.Size.Width, boe.Upper.Location.X, 3);
                Assert.True(boe.Upper.Location.Y < boe.Lower.Location.Y);
                // The total width is the base plus the wider of the two scripts, because the
                // scripts stack rather than sit side by side.
                Assert.Equal(boe.Main.Size.Width + Math.Max(boe.Upper.Size.Width, boe.Lower.Size.Width), boe.Size.Width, 3);
                Assert.True(doc.Size.Width >= boe.Location.X + boe.Size.Width);
                Assert.True(doc.Size.Height >= boe.Size.Height);
                // Scans the document's area for any non-white pixel, which shows that Draw
                // actually painted something.
                bool inked = false;
                for (int x = 0; x < (int)doc.Size.Width && !inked; x++)
                    for (int y = 0; y < (int)doc.Size.Height && !inked; y++)
                        inked = bmp.GetPixel(x, y).ToArgb() != Color.White.ToArgb();
                Assert.True(inked);
            }
        }

        [Fact]
        public void MatrixStacksRowsAndHitTestFindsInnermostElement()
        {
            var cf = new CellFormat();
            var top = new FlowTextElement("a+b", new CellFormat(cf));
            var bottom = new FlowTextElement("c", new CellFormat(cf));
            var m = new MatrixElement { Format = cf, Cells = new[] { new IFlowElement[] { top }, new IFlowElement[] { bottom } } };
            var doc = new FlowLayoutDocument();
            doc.BeginParagraph();
            doc.AddElement(m);
            doc.EndParagraph();

            using (var bmp = new Bitmap(200, 100))
            using (var g = Graphics.FromImage(bmp))
                doc.Layout(new FlowLayout(g, 200, false));

            // Rows stack: the matrix is as tall as both cells together and as wide as the wider
            // one.
            Assert.Equal(top.Size.Height + bottom.Size.Height, m.Size.Height, 3);
            Assert.Equal(Math.Max(top.Size.Width, bottom.Size.Width), m.Size.Width, 3);
            // A point one unit inside the bottom cell, at half its height.
            var hit = doc.FromPosition(new PointF(bottom.Location.X + 1, bottom.Location.Y + bottom.Size.Height / 2));
            // The hit list starts with the innermost element and also contains the enclosing
            // matrix.
            Assert.Same(bottom, hit[0]);
            Assert.Contains(m, hit);
            // A point left of and above the document hits nothing and gives an empty list.
            Assert.Empty(doc.FromPosition(new PointF(-5, -5)));
        }

        [Fact]
        public void ParserTurnsSubAndSuperIntoSmallerShiftedText()
        {
            FlowLayoutDocument doc = new FlowParser().Parse("x<sub>i</sub><super>2</super>");

            // One paragraph with one line, in which each tag becomes its own text element.
            var items = doc.Single().Single().Cast<FlowTextElement>().ToList();
            Assert.Equal(new[] { "x", "i", "2" }, items.Select(t => t.Text));
            Assert.Equal(8.25f, items[0].Format.fontsize);
            // Here the subscript is 4 points below the base size 8.25 and padded 8 on top, which
            // pushes it down.
            Assert.Equal(4.25f, items[1].Format.fontsize);
            Assert.Equal(8, items[1].Format.TopPadding);
            // The superscript is 2 points below the base size and padded 4 at the bottom, which
            // lifts it.
            Assert.Equal(6.25f, items[2].Format.fontsize);
            Assert.Equal(4, items[2].Format.BottomPadding);
        }
    

        [Fact]
        public void NestedLineKeepsRaisedTextOnTheOuterBaseline()
        {
            // a base line whose large text sits above its top shifted its baseline twice
            var small = new FlowTextElement("a", new CellFormat());
            var big = new FlowTextElement("X", new CellFormat { fontsize = 20 });
            var inner = new FlowLine { big };
            // The power's base is itself a line holding the large text; this nesting is what the
            // baseline check is about.
            var power = new BaseOffsetElement { Format = new CellFormat(), Scaler = new FontScaler(), Main = inner, Upper = new FlowTextElement("2", new CellFormat()) };
            var outer = new FlowLine { small, power };

            using (var bmp = new Bitmap(300, 100))
            using (var g = Graphics.FromImage(bmp))
            {
                var l = new FlowLayout(g, 300, false);
                outer.Layout(l);
                // Baseline of an element: its top plus the offset its alignment reports for the
                // Base origin.
                float Base(IFlowElement e)
                {
                    var a = new AlignArg(l) { Origin = LineAlignment.Base };
                    e.GetAlignment(a);
                    return e.Location.Y + a.Y;
                }
                // Text inside the nested line must share the outer line's baseline, to two places.
                Assert.Equal(Base(small), Base(big), 2);
            }
        }

        [Fact]
        public void LongParagraphWrapsAtWordsAndFractionsAndBracketsLayOut()
        {
            // more than 32 words threw while wrapping; an empty fraction threw; a tall
            // angle bracket got a NaN width
            var cf = new CellFormat();
            var doc = new FlowLayoutDocument();
            doc.BeginParagraph();
            // Forty words, more than the 32 named in the comment above.
            doc.AddText(string.Join(" ", Enumerable.Range(1, 40).Select(i => "word" + i)), cf, false);
            doc.EndParagraph();
            var tall = new MatrixElement { Format = cf, Cells = Enumerable.Range(0, 4).Select(i => new IFlowElement[] { new FlowTextElement("r" + i, new CellFormat(cf)) }).ToArray() };
            var bracket = new BracketElement(BracketMode.angle, BracketSide.both, tall) { Format = cf };
            var div = new FlowDivElement { Format = cf };

            using (var bmp = new Bitmap(300, 300))
            using (var g = Graphics.FromImage(bmp))
            {
                // A width of 150 forces the paragraph to wrap onto several lines.
                var l = new FlowLayout(g, 150, false);
                doc.Layout(l);
                // More than two lines, none of them wider than the layout width.
                Assert.True(doc.Single().Count > 2);
                Assert.All(doc.Single(), line => Assert.True(line.Size.Width <= 150));
                bracket.Layout(l);
                // The brackets add width around the four-row matrix, and that width must be a real
                // number.
                Assert.True(bracket.Size.Width > tall.Size.Width && !float.IsNaN(bracket.Size.Width));
                div.Layout(l);
                // A division with no parts lays out with zero height.
                Assert.Equal(0f, div.Size.Height);
            }
        }
    }
}
