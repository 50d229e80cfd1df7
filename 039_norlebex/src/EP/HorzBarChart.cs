using System;
using System.Collections.Generic;
using System.Drawing;
using teldarel.data.erfolgspotentiale;

namespace norlebex.EP
{
    /// <summary>
    /// Label block of one perspective in the spider chart: the title and, per question, its label
    /// followed by a small horizontal bar for the answer (empty while unanswered).
    /// </summary>
    public class HorzBarChart
    {
        /// <summary>Layout of one block: where it is drawn and how big it is.</summary>
        public class RenderInfo
        {
            public Rectangle bounds;
            public int barwidth;
            public int lineheight;
            public int width => bounds.Width;
            public int height => bounds.Height;
            public void Offset(int x, int y) => bounds.Offset(x, y);
        }

        class Row
        {
            public string label, nr;
            public float value;
        }

        readonly string m_title;
        readonly List<Row> m_rows = new List<Row>();
        readonly Font m_font = new Font(FontFamily.GenericSansSerif, 7f);
        readonly Font m_titlefont = new Font(FontFamily.GenericSansSerif, 8f, FontStyle.Bold);

        /// <summary>Answers are option indexes 0..4; the bar is full at the last option.</summary>
        public float maxvalue = 4;

        public HorzBarChart(string title) { m_title = title; }

        public void adddata(string label, string nr, float value) => m_rows.Add(new Row { label = label, nr = nr, value = value });

        /// <summary>Sets the bar of the question answered by a; a negative answer (unanswered) clears it.</summary>
        public void SetValue(antwort a)
        {
            foreach (var r in m_rows)
                if (r.nr == a.nr) r.value = a._antwort < 0 ? float.NaN : a._antwort;
        }

        public RenderInfo render(Graphics g, int barwidth)
        {
            var lh = (int)Math.Ceiling(m_font.GetHeight(g)) + 1;
            var w = (int)Math.Ceiling(g.MeasureString(m_title, m_titlefont).Width);
            foreach (var r in m_rows) w = Math.Max(w, (int)Math.Ceiling(g.MeasureString(r.label, m_font).Width) + barwidth + 4);
            var h = (int)Math.Ceiling(m_titlefont.GetHeight(g)) + 1 + lh * m_rows.Count;
            return new RenderInfo { bounds = new Rectangle(0, 0, w, h), barwidth = barwidth, lineheight = lh };
        }

        public void Draw(Graphics g, RenderInfo ri)
        {
            var x = ri.bounds.Left;
            float y = ri.bounds.Top;
            g.DrawString(m_title, m_titlefont, Brushes.Black, x, y);
            y += m_titlefont.GetHeight(g) + 1;
            var barx = ri.bounds.Right - ri.barwidth;
            foreach (var r in m_rows)
            {
                g.DrawString(r.label, m_font, Brushes.Black, x, y);
                var bar = new RectangleF(barx, y + 2, ri.barwidth, ri.lineheight - 4);
                g.DrawRectangle(Pens.Gray, bar.X, bar.Y, bar.Width, bar.Height);
                if (!float.IsNaN(r.value) && maxvalue > 0)
                    g.FillRectangle(Brushes.SteelBlue, bar.X, bar.Y, bar.Width * Math.Min(1f, Math.Max(0f, r.value / maxvalue)), bar.Height);
                y += ri.lineheight;
            }
        }
    }
}
