/*
 * Measures and draws a bracket that spans a target height. When the font size reaches the target
 * height times scale, one Verdana character is used. Otherwise the bracket is built from
 * Symbol-font pieces: a top piece, a bottom piece, and a middle filled by FillCenter. Width and
 * Draw apply the same threshold test, so both take the same branch for the same arguments.
 */
using System;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
    static class DrawBracket
    {
        const string _open = "([{<", _close = ")]}>";
        internal static string Open(BracketMode mode)
        {
            // The mode's integer value indexes _open and _close, so it must lie within their four
            // characters.
            return _open[(int)mode].ToString();
        }
        static string Close(BracketMode mode)
        {
            return _close[(int)mode].ToString();
        }

        public static float Width(Graphics g, BracketMode mode, bool openBracket, float FontSize, float targetHeight, float scale)
        {
            if (FontSize >= targetHeight * scale)
            {
                using (var font = new Font("Verdana", FontSize))
                {
                    SizeF w = g.MeasureString(openBracket ? Open(mode) : Close(mode), font, PointF.Empty, StringFormat.GenericTypographic);
                    return w.Width;
                }
            }
            var m = new FontMetrics();
            using (m.Font = new Font("Symbol", FontSize))
            {
                m.Update(g);
                switch (mode)
                {
                    case BracketMode.round:
                        return m.StringWidth(g, "æ");
                    case BracketMode.square:
                        return m.StringWidth(g, "é");
                    case BracketMode.curly:
                        return Math.Max(m.StringWidth(g, "ì"), m.StringWidth(g, "ì"));
                }
                // Modes without a tall Symbol piece of their own are drawn with the round pieces,
                // so they take the round piece width.
                return m.StringWidth(g, "æ");
            }
        }

        public static void Draw(Graphics g, PointF location, Brush color, BracketMode mode, bool openBracket, float FontSize, float targetHeight, float scale)
        {
            //le symbole est suffisamment grand pour l'hauter voulue
            if (FontSize >= targetHeight * scale)
            {
                using (var font = new Font("Verdana", FontSize))
                    g.DrawString(openBracket ? Open(mode) : Close(mode), font, color, location, StringFormat.GenericTypographic);
            }
            else
            {
                // This is the top piece's character code. The middle piece is one code later and
                // the bottom piece two codes later. Square brackets shift the codes by 3 and curly
                // brackets by 6; any other mode keeps the round codes.
                int open = openBracket ? 0xE6 : 0xF6;// 230 : 246;
                int centerOpen = 0;//element to draw repeated
                int centerClose = 0;
                switch (mode)
                {
                    case BracketMode.round:
                        centerOpen = open + 1;
                        centerClose = centerOpen;
                        break;
                    case BracketMode.square:
                        open += 3;
                        centerOpen = open + 1;
                        centerClose = centerOpen;
                        break;
                    case BracketMode.curly:
                        open += 6;
                        centerOpen = open + 1;
                        // Curly brackets pass a fill piece that differs from their middle piece,
                        // which sends FillCenter into its split branch. Round and square brackets
                        // pass the same piece twice and get plain repetition.
                        centerClose = 0xEF;
                        break;
                }
                FontMetrics fm = new FontMetrics();
                fm.Font = new Font("Symbol", FontSize); fm.Update(g);
                g.DrawString(((char)open).ToString(), fm.Font, color, location, StringFormat.GenericTypographic);
                // The bottom piece ends at the target height and the fill spans the space between.
                // With targetHeight 60, Height 15 and Baseline 12, the bottom piece starts 45
                // below location and the fill covers 33 units starting 12 below it.
                g.DrawString(((char)(open + 2)).ToString(), fm.Font, color, new PointF(location.X, location.Y + (targetHeight - fm.Height - 0)), StringFormat.GenericTypographic);
                FillCenter(g, new PointF(location.X, location.Y + 0 + fm.Baseline), color, fm, ((char)centerOpen).ToString(), ((char)centerClose).ToString(), targetHeight - fm.Baseline - fm.Height);
                fm.Font.Dispose();
            }
        }

        private static void FillCenter(Graphics g, PointF location, Brush brush, FontMetrics fm, string CenterElement, string FillElement, float targetHeight)
        {
            // Recursion stops once no height is left to fill.
            if (targetHeight <= 0) return;
            if (CenterElement == FillElement)
            {
                var format = (StringFormat)StringFormat.GenericTypographic.Clone();
                // Clearing LineLimit and NoClip lets a partly fitting glyph be drawn and clipped
                // to the rectangle, so the last copy is cut at the bottom.
                format.FormatFlags &= ~(StringFormatFlags.LineLimit | StringFormatFlags.NoClip);
                RectangleF r = new RectangleF(location, new SizeF(100, fm.Height + 1));
                float ybottom = location.Y + targetHeight;
                while (r.Y < ybottom)
                {
                    if (r.Bottom > ybottom)
                    {
                        // The last rectangle is trimmed to end 2 units past the fill bottom, which
                        // is where the bottom piece starts.
                        r.Height = ybottom - r.Top + 2;
                    }
                    g.DrawString(CenterElement, fm.Font, brush, r, format);
                    r.Y += fm.Baseline;
                }
                format.Dispose();
                return;
            }
            var format2 = (StringFormat)StringFormat.GenericTypographic.Clone();
            format2.FormatFlags &= ~(StringFormatFlags.LineLimit | StringFormatFlags.NoClip);
            // A distinct centre piece goes midway, and the space above and below it is filled with
            // the repeated piece. With targetHeight 40 and Baseline 10, each half is 15, the
            // centre sits 15 down, and the fills cover 0 to 15 and 25 to 40.
            float newTargethight = (targetHeight - fm.Baseline) / 2;
            PointF newLocation = new PointF(location.X, location.Y + newTargethight);
            g.DrawString(CenterElement, fm.Font, brush, newLocation, format2);
            format2.Dispose();
            FillCenter(g, location, brush, fm, FillElement, FillElement, newTargethight);
            FillCenter(g, new PointF(location.X, newLocation.Y + fm.Baseline), brush, fm, FillElement, FillElement, newTargethight);
        }
    }
}
