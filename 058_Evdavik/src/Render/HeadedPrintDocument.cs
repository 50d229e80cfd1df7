using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;

namespace Evdavik.Render
{
    /// <summary>
    /// Header and footer texts of printed pages (left, centre, right), stored in the settings as
    /// "Printing". Placeholders: &amp;p page, &amp;P and &amp;n page count, &amp;f document name,
    /// &amp;d and &amp;D date, &amp;t time, &amp;w and &amp;W weekday, and properties set on the
    /// print document (e.g. &amp;l, &amp;U).
    /// </summary>
    public class HeaderFooter
    {
        public string[] header = { "", "", "" };
        public string[] footer = { "", "&d", "&p / &P" };
    }

    /// <summary>Render items (statement index and part) placed on one printed page.</summary>
    public class RenderPageInfo
    {
        public struct Item
        {
            public int renderinfoindex;
            public int renderpage;
        }

        public readonly int pagenumber;
        public readonly List<Item> items = new List<Item>();

        public RenderPageInfo(int pagenumber) { this.pagenumber = pagenumber; }

        public bool IsEmpty() => items.Count == 0;

        public void AddItem(int renderinfoindex, int renderpage) =>
            items.Add(new Item { renderinfoindex = renderinfoindex, renderpage = renderpage });
    }

    /// <summary>
    /// Print document that writes header and footer on each page and lets the report draw the
    /// space between them (PrintContent).
    /// </summary>
    public class HeadedPrintDocument : PrintDocument
    {
        public class PrintContentEventArgs : EventArgs
        {
            public readonly Graphics graphics;
            public readonly Rectangle bounds;
            public readonly int page;
            public bool HasMore;

            public PrintContentEventArgs(Graphics graphics, Rectangle bounds, int page)
            {
                this.graphics = graphics;
                this.bounds = bounds;
                this.page = page;
            }
        }

        public delegate void PrintContentEventHandler(HeadedPrintDocument sender, PrintContentEventArgs e);
        public event PrintContentEventHandler PrintContent;

        private readonly Dictionary<string, string> m_props = new Dictionary<string, string>();
        private int m_page;
        /// <summary>Set by the report after layout: number of page slots, 1 more than pages.</summary>
        public int pagecount;

        public HeadedPrintDocument(HeaderFooter headerFooter)
        {
            HeaderFooter = headerFooter ?? new HeaderFooter();
        }

        public HeaderFooter HeaderFooter { get; set; }
        public Report Report { get; set; }
        public Font Font { get; set; } = new Font("Arial", 8f);

        public void SetProp(string key, string value) => m_props[key] = value;

        public string Expand(string text)
        {
            if (string.IsNullOrEmpty(text)) return string.Empty;
            foreach (var p in m_props) text = text.Replace(p.Key, p.Value);
            var now = DateTime.Now;
            return text.Replace("&P", Math.Max(pagecount - 1, m_page).ToString())
                .Replace("&p", m_page.ToString())
                .Replace("&n", Math.Max(pagecount - 1, m_page).ToString())
                .Replace("&D", now.ToLongDateString())
                .Replace("&d", now.ToShortDateString())
                .Replace("&t", now.ToShortTimeString())
                .Replace("&W", now.ToString("dddd"))
                .Replace("&w", now.ToString("ddd"))
                .Replace("&f", DocumentName);
        }

        protected override void OnBeginPrint(PrintEventArgs e)
        {
            m_page = 1;
            base.OnBeginPrint(e);
        }

        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            base.OnPrintPage(e);
            var b = e.MarginBounds;
            int hh = LinesHeight(e.Graphics, HeaderFooter.header), fh = LinesHeight(e.Graphics, HeaderFooter.footer);
            var content = new Rectangle(b.Left, b.Top + hh, b.Width, b.Height - hh - fh);
            var args = new PrintContentEventArgs(e.Graphics, content, m_page);
            PrintContent?.Invoke(this, args);
            // Drawn after the content, so the page count is known on the first page.
            DrawLine(e.Graphics, HeaderFooter.header, new Rectangle(b.Left, b.Top, b.Width, hh), StringAlignment.Near);
            DrawLine(e.Graphics, HeaderFooter.footer, new Rectangle(b.Left, b.Bottom - fh, b.Width, fh), StringAlignment.Far);
            e.HasMorePages = args.HasMore;
            m_page++;
        }

        private int LinesHeight(Graphics g, string[] texts)
        {
            float h = 0;
            foreach (var t in texts) if (!string.IsNullOrEmpty(t)) h = Math.Max(h, g.MeasureString(Expand(t), Font).Height);
            return h == 0 ? 0 : (int)Math.Ceiling(h) + 6;
        }

        private void DrawLine(Graphics g, string[] texts, Rectangle r, StringAlignment vertical)
        {
            if (r.Height == 0) return;
            var align = new[] { StringAlignment.Near, StringAlignment.Center, StringAlignment.Far };
            for (int i = 0; i < texts.Length && i < 3; i++)
                using (var sf = new StringFormat { Alignment = align[i], LineAlignment = vertical })
                    g.DrawString(Expand(texts[i]), Font, Brushes.Black, r, sf);
        }
    }
}
