using System;
using System.Collections.Generic;
using System.Drawing;
using Evdavik.Elements.Table;

namespace Evdavik.Render
{
    /// <summary>
    /// Statement showing one table: subclasses build <see cref="table"/> in RenderTable; when
    /// printing, the rows are split over as many pages as the page height requires.
    /// </summary>
    public abstract class TableRenderInfo : RenderInfo
    {
        public TableDef table;
        private readonly List<int> m_pagestart = new List<int> { 0 };
        private RenderLayoutArgs m_last;

        public delegate void SortChangedEventHandler(TableRenderInfo sender);
        public event SortChangedEventHandler SortChanged;

        /// <summary>Builds and renders the table for the given layout.</summary>
        public abstract void RenderTable(RenderLayoutArgs r);

        public override SizeF size => table == null ? SizeF.Empty : (SizeF)table.size;

        public override void render(RenderLayoutArgs r)
        {
            m_last = r;
            RenderTable(r);
            m_pagestart.Clear();
            m_pagestart.Add(0);
            if (table == null || !r.printing) return;
            // Rows are put on a page while they fit; a row taller than a page gets a page alone.
            float room = r.firstpageheight / PrintScale, used = 0;
            for (int i = 0; i < table.rows.Count; i++)
            {
                int h = table.rows[i].height;
                if (used + h > room && used > 0)
                {
                    m_pagestart.Add(i);
                    room = r.defaultpageheight / PrintScale;
                    used = 0;
                }
                used += h;
            }
        }

        /// <summary>Renders the table again with the last layout, e.g. after a new sort order.</summary>
        public void Rebuild(Graphics g)
        {
            if (m_last == null) return;
            render(new RenderLayoutArgs(g, m_last.pagewidth, m_last.firstpageheight, m_last.defaultpageheight, m_last.printing, m_last.landscape));
        }

        public override int PageSpan => m_pagestart.Count;

        private int LastRow(int page) => page + 1 < m_pagestart.Count ? m_pagestart[page + 1] - 1 : (table?.rows.Count ?? 0) - 1;

        public override SizeF pagesize(int page)
        {
            if (table == null) return SizeF.Empty;
            int h = 0;
            for (int i = m_pagestart[page]; i <= LastRow(page); i++) h += table.rows[i].height;
            return new SizeF(size.Width * PrintScale, h * PrintScale);
        }

        public override void Draw(Graphics g, int page, bool print)
        {
            if (table == null) return;
            if (page >= m_pagestart.Count) page = 0;
            table.Draw(g, Point.Empty, m_pagestart[page], LastRow(page));
            if (!print) DrawSelection(g);
        }

        /// <summary>True keeps the table out of copy and export.</summary>
        public virtual bool DisableCopy() => false;

        public object GetTable() => table;

        public override string HtmlCopyString() => table?.HtmlString() ?? string.Empty;

        public override string TextCopyString(char separator) => table?.TextString(separator) ?? string.Empty;

        public override void CreateHTML(HtmlOutput ho)
        {
            if (table != null) table.CreateHTML(ho);
        }

        protected void OnSortChanged() => SortChanged?.Invoke(this);
    }

    /// <summary>
    /// Statement showing one chart, sized to the page within MinSize and MaxSize (empty = no
    /// limit).
    /// </summary>
    public class ChartRenderInfo : RenderInfo
    {
        public Evdavik.Elements.Chart.ChartDef chart;
        public Point MaxSize;
        public Point MinSize;
        private readonly InnerFrame m_frame = new InnerFrame();
        /// <summary>Room kept free around the chart.</summary>
        public System.Drawing.Printing.Margins InnerPadding => m_frame.InnerPadding;
        /// <summary>Background gradient (left to right) and frame of charts on screen; set by the program.</summary>
        public static Color FromColor = Color.White, ToColor = Color.White, FrameColor = Color.Empty;

        public ChartRenderInfo() { }
        public ChartRenderInfo(Evdavik.Elements.Chart.ChartDef chart) { this.chart = chart; }

        public override SizeF size => chart == null ? SizeF.Empty : chart.size + new SizeF(m_frame.InnerPaddingWidth, m_frame.InnerPaddingHeight);

        public override void render(RenderLayoutArgs r)
        {
            if (chart == null) return;
            float w = r.pagewidth - m_frame.InnerPaddingWidth, h = r.firstpageheight - m_frame.InnerPaddingHeight;
            if (MaxSize.X > 0) w = Math.Min(w, MaxSize.X);
            if (MaxSize.Y > 0) h = Math.Min(h, MaxSize.Y);
            if (MinSize.X > 0) w = Math.Max(w, MinSize.X);
            if (MinSize.Y > 0) h = Math.Max(h, MinSize.Y);
            chart.render(r.g, w, h, h, r.printing);
        }

        public override void Draw(Graphics g, int page, bool print)
        {
            if (chart == null) return;
            if (!print && size.Width >= 1 && size.Height >= 1)
                using (var b = new System.Drawing.Drawing2D.LinearGradientBrush(new RectangleF(PointF.Empty, size), FromColor, ToColor, 0f))
                    g.FillRectangle(b, new RectangleF(PointF.Empty, size));
            g.TranslateTransform(InnerPadding.Left, InnerPadding.Top);
            chart.Draw(g);
            g.TranslateTransform(-InnerPadding.Left, -InnerPadding.Top);
            if (!print && !FrameColor.IsEmpty)
                using (var p = new Pen(FrameColor))
                    g.DrawRectangle(p, 0, 0, size.Width - 1, size.Height - 1);
            if (!print) DrawSelection(g);
        }
    }
}
