/*
 * Measures and draws a run of text in its cell format and can cut itself for wrapping. Layout
 * measures the string plus padding. SplitAt breaks the text into word ranges, lets GDI+ lay them
 * out within the target width, finds where a word wraps back to the left, keeps the text before
 * that point and returns the rest as a new element. Base is the preferred alignment, so lines
 * align text of different sizes on the baseline. Two subclasses draw the text with a single or a
 * double overline.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
    public class FlowTextElement : FlowElement
    {
        protected string m_text;
        public string Text { get => m_text; set => m_text = value; }

        public FlowTextElement(string text, CellFormat cf, bool wrapafter) : base(cf,wrapafter)
        {
            Text = text;
        }

        public FlowTextElement(string text, CellFormat cf) : this(text, cf, false)
        {
        }

        public FlowTextElement(string text) : this(text, new CellFormat(), false)
        {
        }

        public FlowTextElement() : base()
        {
        }

        public override void Layout(FlowLayout l)
        {
            SizeF layout = l.g.MeasureString(m_text, Format.Font, PointF.Empty, StringFormat.GenericTypographic);
            // The size is the typographic string extent plus the format's padding; no wrapping
            // happens here.
            m_size = layout + Format.Padding.Size;
        }

        public override void Draw(Graphics g)
        {
            // The base drawing comes first, then the text is painted at the inner location with
            // the same typographic format used to measure it.
            base.Draw(g);
            using (Brush b = new SolidBrush(Format.textcolor))
                g.DrawString(m_text, Format.Font, b, InternalLocation, StringFormat.GenericTypographic);
        }

        public override string ToString()
        {
            return Text;
        }

        internal CharacterRangeElement[] SplitToWords(FlowLayout l)
        {
            List<CharacterRangeElement> res = new List<CharacterRangeElement>();
            // Each range after the first starts at the whitespace before its word, so for "ab cd"
            // the ranges are [0,2) "ab" and [2,5) " cd".
            CharacterRangeElement range = new CharacterRangeElement(m_text, 0);
            bool inWord = false;

            range = new CharacterRangeElement(m_text, 0);

            for (int i = 0; i < m_text.Length; i++)
            {
                if (char.IsWhiteSpace(m_text[i]))
                {
                    if (inWord)
                    {
                        range.IndexAfter = i;
                        res.Add(range);
                        // Only the first whitespace after a word closes the range; further
                        // whitespace joins the next range, and trailing whitespace ends up as a
                        // final range of its own.
                        range = new CharacterRangeElement(m_text, i);
                        inWord = false;
                    }
                }
                else
                {
                    inWord = true;
                }
            }

            // The open range is always added, so an empty string yields one empty range and the
            // arrays used by SplitAt are never empty.
            range.IndexAfter = m_text.Length; // Add last word
            res.Add(range);
            return res.ToArray();
        }


        /// <summary>
        /// In case the array to wide for the layout, break the element in two, and leave in the original array the element that fits in the layout width
        /// </summary>
        /// <param name="l"></param>
        /// <param name="width"></param>
        /// <returns>The element that do not fits in the layout width</returns>
        public FlowTextElement SplitAt(FlowLayout l, float width)
        {
            // The tail element takes this element's format and wrap flag; its text is filled in
            // only when a split happens.
            FlowTextElement res = new FlowTextElement(string.Empty, Format, WrapAfter);
            // Compute the number of line needed to print the text
            SizeF layout = l.g.MeasureString(m_text, Format.Font, new SizeF(width, 200), StringFormat.GenericTypographic);

            // Split the text by ranges, words
            CharacterRangeElement[] ranges = SplitToWords(l);

            // measure foreach ranges an get the regions that result
            Region[] r = new Region[ranges.Length];
            using (StringFormat fmt = new StringFormat(StringFormat.GenericTypographic))
            {
                // GDI+ accepts at most 32 measurable ranges per call, so words are measured in batches.
                for (int s = 0; s < ranges.Length; s += 32)
                {
                    CharacterRange[] cranges = new CharacterRange[Math.Min(32, ranges.Length - s)];
                    for (int i = 0; i < cranges.Length; i++)
                        cranges[i] = ranges[s + i].m_range;
                    fmt.SetMeasurableCharacterRanges(cranges);
                    // The height is effectively unlimited, so every word gets a measured position
                    // within the width on whichever wrapped line GDI+ puts it.
                    l.g.MeasureCharacterRanges(m_text, Format.Font, new RectangleF(0, 0, width, 200000),
                        fmt).CopyTo(r, s);
                }
            }

            // Each range stores its measured bounds; the loop below reads their left edges.
            for (int i = 0; i < r.Length; i++)
            {
                // Set each region in the ranges found
                ranges[i].SetRegion(r[i], l.g);
            }

            // Create a new collection for each line
            Dictionary<int, List<CharacterRangeElement>> lineNbs = new Dictionary<int, List<CharacterRangeElement>>();
            int curline = 0;
            lineNbs.Add(0, new List<CharacterRangeElement>());
            float lastpos = 0;

            if (r[0].GetBounds(l.g).Width > width) // Otherwise this will create an infinite loop while computing an unbreakable word (mathematical expression)
            {
                return null;
            }


            for (int i = 0; i < ranges.Length; i++)
            {
                var char_range = ranges[i];

                if (i > 0)
                {
                    // Words are visited in text order, so a left edge smaller than the previous
                    // word's marks the start of a new wrapped line.
                    if (char_range.m_rect.Left < lastpos) // We go back to the left, new line
                    {
                        curline++;
                        lineNbs.Add(curline, new List<CharacterRangeElement>());
                    }
                }
                lastpos = char_range.m_rect.Left;

                char_range.m_line = curline;
                lineNbs[curline].Add(char_range);
            }

            // A single line means GDI+ wrapped nothing, so there is no split.
            if (lineNbs.Count == 1) // The text fits in the width
                return null;

            // Only the first break matters: for "one two three" where " three" is measured left of
            // " two", line two starts at index 7, so res gets " three" and this element keeps "one
            // two".
            res.Text = m_text.Substring(lineNbs[1][0].First);
            this.Text = m_text.Substring(0, lineNbs[1][0].First);
            return res;
        }

        public override void GetAlignment(AlignArg align)
        {
            switch (align.Origin)
            {
                case LineAlignment.Top:
                    align.Y = 0; break;
                case LineAlignment.Bottom:
                    align.Y = Size.Height; break;
                case LineAlignment.Center:
                    align.Y = Size.Height / 2; break;
                case LineAlignment.Base:
                    FontMetrics fm = new FontMetrics(this.Format.Font);
                    fm.Update(align.layout.g);
                    // The baseline comes from the element's own font metrics, offset by the top
                    // padding so it counts from the top of the padded box.
                    align.Y = fm.Baseline + Format.Padding.Top;
                    break;
                default:
                    align.Y = float.NaN;
                    break;
            }
        }

        public override LineAlignment PreferedAlignment => LineAlignment.Base;
    }


    public class FlowOverlineTextElement : FlowTextElement
    {
        public FlowOverlineTextElement(string text, CellFormat cf, bool wrapafter) : base(text, cf, wrapafter)
        {
        }

        /// <summary>
        /// Draws the text at the outer location without the typographic format, then measures the
        /// whole string's region and draws a line along its top edge.
        /// </summary>
        public override void Draw(Graphics g)
        {
            PointF location = ExternalLocation;
            using (Brush b = new SolidBrush(Format.textcolor))
                g.DrawString(m_text, Format.Font, b, location);

            StringFormat fmt = new StringFormat(StringFormat.GenericTypographic);
            CharacterRange[] cranges = new CharacterRange[1] { new CharacterRange(0, Text.Length) };
            fmt.SetMeasurableCharacterRanges(cranges);
            // The rectangle is sized to the drawn string, so long or large text is measured whole.
            Region[] rg = g.MeasureCharacterRanges(Text, Format.Font, new RectangleF(location, g.MeasureString(Text, Format.Font)),
                fmt);
            RectangleF llu = rg[0].GetBounds(g);
            rg[0].Dispose();
            fmt.Dispose();

            using (Pen p = new Pen(Format.textcolor))
            {
                g.DrawLine(p, llu.Location, new PointF(llu.Right, llu.Top));
            }
        }
    }

    public class FlowDoubleOverlineTextElement : FlowTextElement
    {
        public FlowDoubleOverlineTextElement(string text, CellFormat cf, bool wrapafter) : base(text, cf, wrapafter)
        {
        }

        /// <summary>
        /// Works like the single overline, but draws two lines, one unit above and one unit below
        /// the top of the measured text.
        /// </summary>
        public override void Draw(Graphics g)
        {
            PointF location = ExternalLocation;
            using (Brush b = new SolidBrush(Format.textcolor))
                g.DrawString(m_text, Format.Font, b, location);

            StringFormat fmt = new StringFormat(StringFormat.GenericTypographic);
            CharacterRange[] cranges = new CharacterRange[1] { new CharacterRange(0, Text.Length) };
            fmt.SetMeasurableCharacterRanges(cranges);
            Region[] rg = g.MeasureCharacterRanges(Text, Format.Font, new RectangleF(location, g.MeasureString(Text, Format.Font)),
                fmt);
            RectangleF llu = rg[0].GetBounds(g);
            rg[0].Dispose();
            fmt.Dispose();

            using (Pen p = new Pen(Format.textcolor))
            {
                g.DrawLine(p, new PointF(llu.Left, llu.Top - 1), new PointF(llu.Right, llu.Top - 1));
                g.DrawLine(p, new PointF(llu.Left, llu.Top + 1), new PointF(llu.Right, llu.Top + 1));
            }
        }
    }
}
