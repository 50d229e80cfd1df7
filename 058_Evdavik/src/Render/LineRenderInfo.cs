/*
 * Combines RenderInfo children into one line, side by side by default or stacked with the Vertical
 * flag, and size, Draw and the hit test each branch on that flag. render lays out each child,
 * optionally on an equal share of the page width and again at the tallest child's height, then
 * ScaleAndMove works out a scale and indent that fit the line on the page. Draw moves the Graphics
 * origin from child to child and moves it back by the summed offset at the end. Selection changes
 * of any child are re-raised by the line itself.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Evdavik.Elements.Table;

namespace Evdavik.Render
{
    public class LineRenderInfo : RenderInfo
    {
        protected RenderInfo[] m_items;
        protected Flags m_flags;
        protected float m_scale;
        protected int m_indent;

        public RenderInfo item(int index) => m_items[index];

        public RenderInfo[] items
        {
            get
            {
                return m_items;
            }
            // Subscribes to each child's SelectedChanged, which OnSelectedChanged re-raises; a
            // null array is stored without subscribing.
            protected set
            {
                m_items = value;
                if (value == null)
                    return;
                foreach (var renderInfo in m_items)
                    renderInfo.SelectedChanged += OnSelectedChanged;
            }
        }

        public override float PrintScale
        {
            get
            {
                // m_scale stays zero until ScaleAndMove has run, and reads as 1 until then.
                if (m_scale == 0.0)
                    return 1f;
                return m_scale;
            }
        }

        /// <summary>
        /// Sums the children's own counts, so a nested line contributes the sum over its children.
        /// </summary>
        public override int RenderInfoCount => m_items.Sum(x => x.RenderInfoCount);

        public override SizeF size
        {
            get
            {
                var sizeF = new SizeF();
                if ((m_flags & Flags.Vertical) != 0)
                {
                    // stacked: the widest item and the heights added up
                    foreach (var ri in m_items)
                    {
                        sizeF.Width = Math.Max(sizeF.Width, ri.size.Width);
                        sizeF.Height += ri.size.Height + ri.padding.Top + ri.padding.Bottom;
                    }
                    return sizeF;
                }
                // Side by side: the tallest item, and widths plus only inner paddings, as the
                // first item's left and last item's right padding are skipped. Example with widths
                // 100, 50, 80 and all paddings 5: 100+5, then +5+50+5, then +5+80, giving 250.
                for (int index = 0; index < m_items.Length; ++index)
                {
                    var renderInfo = m_items[index];
                    sizeF.Height = Math.Max(sizeF.Height, renderInfo.size.Height);
                    sizeF.Width = sizeF.Width + renderInfo.size.Width;
                    if (index > 0)
                        sizeF.Width = sizeF.Width + renderInfo.padding.Left;
                    if (index < m_items.Length - 1)
                        sizeF.Width = sizeF.Width + renderInfo.padding.Right;
                }
                return sizeF;
            }
        }

        public LineRenderInfo(RenderInfo[] r, Flags flags = Flags.SameWidth)
        {
            m_flags = flags;
            items = r;
        }

        public override void Draw(Graphics g, int page, bool print)
        {
            float num = 0.0f;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            if ((m_flags & Flags.Vertical) != 0)
            {
                // Each child is shifted down by its top padding before drawing and by its height
                // plus bottom padding after; dy sums both so the last shift undoes them.
                var dy = 0.0f;
                foreach (var ri in m_items)
                {
                    g.TranslateTransform(0.0f, ri.padding.Top);
                    ri.Draw(g, page, print);
                    if (!print) ri.DrawSelection(g);
                    var h = ri.size.Height + ri.padding.Bottom;
                    g.TranslateTransform(0.0f, h);
                    dy += ri.padding.Top + h;
                }
                g.TranslateTransform(0.0f, -dy);
                return;
            }
            var dx = 0.0f;
            for (int index = 0; index < m_items.Length; ++index)
            {
                m_items[index].Draw(g, page, print);
                if (!print)
                    m_items[index].DrawSelection(g);
                // On the last item num keeps the previous step's value, which only affects dx,
                // undone below.
                if (index < m_items.Length - 1)
                    num = m_items[index + 1].padding.Left;
                // Every step advances by the current item's width and the paddings between it and
                // the next item.
                var num2 = m_items[index].size.Width + m_items[index].padding.Right + num;
                g.TranslateTransform(num2, 0.0f);
                dx += num2;
            }
            g.TranslateTransform(-dx, 0.0f);
        }

        public TableRenderInfo[] GetTables() => items.OfType<TableRenderInfo>().Where(x => !x.DisableCopy()).ToArray();

        /// <summary>
        /// Walks the children by size alone, ignoring paddings, along y when stacked and along x
        /// otherwise; a point past the last child gives null, so OnMouseDown forwards nothing.
        /// </summary>
        protected RenderInfo ItemFromPosition(float x, float y)
        {
            if ((m_flags & Flags.Vertical) != 0)
            {
                foreach (var renderInfo in items)
                {
                    if (y < renderInfo.size.Height) return renderInfo;
                    y -= renderInfo.size.Height;
                }
                return null;
            }
            foreach (var renderInfo in items)
            {
                if (x < renderInfo.size.Width)
                    return renderInfo;
                x -= renderInfo.size.Width;
            }
            return null;
        }

        public override void OnMouseDown(MouseEventArgs e, Control c)
        {
            base.OnMouseDown(e, c);
            ItemFromPosition((float)e.X, (float)e.Y)?.OnMouseDown(e, c);
        }

        private void OnSelectedChanged(RenderInfo sender) => RaiseSelectedChanged(sender);

        public override void render(RenderLayoutArgs r)
        {
            RenderInfo renderInfo;
            SizeF sizeF;
            var pagewidth = r.pagewidth;
            // SameHeight and SameWidth both give each child an equal share of the width, e.g. 600
            // units over 3 children gives 200 each.
            if ((m_flags & (Flags.SameHeight | Flags.SameWidth)) != (Flags)0)
                r.pagewidth /= m_items.Length;
            var val2 = 0.0f;
            foreach (var renderinfo in m_items)
            {
                renderInfo = renderinfo;
                renderInfo.render(r);
                sizeF = renderInfo.size;
                val2 = Math.Max(val2, sizeF.Height);
            }
            if ((m_flags & (Flags.SameHeight | Flags.SameWidth)) != (Flags)0)
            {
                // Both page heights become the tallest child's height and shorter children are
                // rendered again with it; only pagewidth is restored at the end, so the caller
                // keeps the changed heights.
                r.firstpageheight = val2;
                r.defaultpageheight = r.firstpageheight;
                foreach (var renderinfo in m_items)
                {
                    renderInfo = renderinfo;
                    if ((double)renderInfo.size.Height < val2)
                    {
                        if (renderInfo is ChartRenderInfo)
                        {
                            var chartRenderInfo = (ChartRenderInfo)renderInfo;
                            sizeF = renderInfo.size;
                            // A shorter chart gets a minimum size of its current width and the
                            // tallest height, rounded and checked, before its second render.
                            chartRenderInfo.MinSize = checked(new Point((int)Math.Round(sizeF.Width), (int)Math.Round(val2)));
                            ((ChartRenderInfo)renderInfo).MaxSize = ((ChartRenderInfo)renderInfo).MaxSize;
                        }
                        renderInfo.render(r);
                    }
                }
            }
            r.pagewidth = pagewidth;
            ScaleAndMove(r);
        }

        protected void ScaleAndMove(RenderLayoutArgs r)
        {
            // Example with a 500-unit page: a 400-unit line keeps scale 1 and is indented
            // (500-400)/2 = 50; a 1000-unit line gets scale 0.5 and no indent.
            if (size.Width <= r.pagewidth)
            {
                m_scale = 1f;
                var num = (r.pagewidth - size.Width) / 2f;
                m_indent = checked((int)Math.Round((double)num));
            }
            else
            {
                m_scale = r.pagewidth / size.Width;
                m_indent = 0;
            }
        }
        /// <summary>
        /// Bit flags that can be combined; render treats SameHeight and SameWidth alike.
        /// </summary>
        public enum Flags
        {
            SameHeight = 1,
            SameWidth = 2,
            // items one below the other instead of side by side
            Vertical = 4,
            // each item laid out over the full page width (no sharing of the width)
            StretchRecordsHorizontal = 8,
        }
    }
}
