/*
 * Abstract base for a report element that can be laid out, drawn, exported to HTML and selected
 * with the mouse. Subclasses supply size, render and Draw. The base derives page sizes from these,
 * builds an HTML image, draws a selection outline and toggles selection on mouse presses. Layout
 * options and selection state are packed into one private bit set, read and written through
 * boolean properties. Changing Selected, whether directly or through a mouse press on a selectable
 * element, raises SelectedChanged.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Evdavik.Elements.Table;

namespace Evdavik.Render
{
    public abstract class RenderInfo
    {
        /// <summary>
        /// Handlers receive the element whose selection state changed.
        /// </summary>
        public delegate void SelectedChangedEventHandler(RenderInfo sender);
        public event SelectedChangedEventHandler SelectedChanged;

        /// <summary>
        /// Bit values combined in m_flags; center is the union of centerscreen and centerprint, so
        /// it covers both bits at once.
        /// </summary>
        private enum flags
        {
            centerscreen = 0x1,
            centerprint = 0x2,
            center = 0x3,
            forceBreakBefore = 0x4,
            forceBreakAfter = 0x8,
            landscape = 0x10,
            selectable = 0x20,
            selected = 0x40
        }

        /// <summary>
        /// Starts at zero, so every option is off until a property sets it.
        /// </summary>
        private flags m_flags;
        protected Margins m_outerpadding;
        /// <summary>
        /// A single hatched pen, created in the static constructor and shared by every instance.
        /// </summary>
        protected static Pen m_selectionpen;

        public RenderInfo()
        {
            // Clears both centering bits through the property rather than touching m_flags
            // directly.
            HorzCenterOnPage = false;
            m_outerpadding = new Margins(0, 0, 0, 0);
        }

        public SizeF FirstPageSize {
            get
            {
                // With PageSpan 0 there is no page index to ask for, so the whole size scaled by
                // PrintScale is returned; for example, size 200×100 with PrintScale 0.5 gives
                // 100×50.
                if (PageSpan == 0)
                    return new SizeF(size.Width * PrintScale, size.Height * PrintScale);
                return pagesize(0);
            }
        }

        public bool ForcePageBreakAfter {
            get { return (m_flags & flags.forceBreakAfter) != 0; }
            set
            {
                if (value)
                    m_flags |= flags.forceBreakAfter;
                else
                    m_flags &= ~flags.forceBreakAfter;
            }
        }

        public bool ForcePageBreakBefore {
            get { return (m_flags & flags.forceBreakBefore) != 0; }
            set {
                if (value)
                    m_flags |= flags.forceBreakBefore;
                else
                    m_flags &= ~flags.forceBreakBefore;
            }
        }

        public bool HorzCenterOnPage {
            // True when either centering bit is set; the setter always sets or clears both bits
            // together.
            get { return (m_flags & flags.center) != 0; }
            set {
                if (value)
                    m_flags |= flags.center;
                else
                    m_flags &= ~flags.center;
            }
        }

        public bool Landscape {
            get { return (m_flags & flags.landscape) != 0; }
            set {
                if (value)
                    m_flags |= flags.landscape;
                else
                    m_flags &= ~flags.landscape;
            }
        }

        public SizeF LastPageSize {
            get {
                if (PageSpan == 0)
                    return new SizeF(size.Width * PrintScale, size.Height * PrintScale);
                // The last index is PageSpan - 1, so a PageSpan of 3 reads pagesize(2).
                return pagesize(PageSpan - 1);
            }
        }

        public abstract SizeF size { get; }

        public Margins padding => m_outerpadding;

        /// <summary>
        /// The default ignores the page index, so every page reports the full size scaled by
        /// PrintScale.
        /// </summary>
        public virtual SizeF pagesize(int page) {
            return new SizeF(size.Width * PrintScale, size.Height * PrintScale);
        }

        public virtual int PageSpan => 1;

        public virtual string ParagraphTitle => null;

        public virtual float PrintScale => 1;

        /// <summary>
        /// 報告に何個の RenderInfo が表示されるか
        /// </summary>
        public virtual int RenderInfoCount => 1;

        public bool Selectable {
            get { return (m_flags & flags.selectable) != 0; }
            set {
                if (value)
                    m_flags |= flags.selectable;
                else
                    m_flags &= ~flags.selectable;
            }
        }

        public bool Selected {
            get { return (m_flags & flags.selected) != 0; }
            set {
                // The event fires only on an actual change; assigning the current value does
                // nothing.
                if (value != Selected)
                {
                    if (value)
                        m_flags |= flags.selected;
                    else
                        m_flags &= ~flags.selected;
                    SelectedChanged?.Invoke(this);
                }
            }
        }

        public void AddHtmlLineBreak(HtmlOutput ho)
        {
            ho.htmltext.Append("<br/>");
        }

        public virtual Control CreateControl()
        {
            return new RenderControl(this);
        }

        public virtual void CreateHTML(HtmlOutput ho)
        {
            // The bitmap size rounds the element size to whole pixels, so 120.4×80.6 gives 120×81;
            // page 0 is then drawn in screen mode.
            Bitmap b = new Bitmap((int)Math.Round(size.Width), (int)Math.Round(size.Height));
            var g = Graphics.FromImage(b);
            Draw(g, 0, false);
            g.Dispose();
            var filename = ho.CreateFileName();
            ho.htmltext.Append($"<img src=\"{filename}\" width=\"{b.Width}\" height=\"{b.Height}\">");
            // The bitmap is not disposed here; it is handed to ho.images together with the
            // generated file name used in the tag.
            ho.images.Add(new HtmlImage() { filename = filename, image = b });
        }

        public virtual void DrawSelection(Graphics g)
        {
            // The outline is drawn only while selected, and width and height are reduced by 1 so
            // the right and bottom edges stay inside the element's area.
            if (Selected)
                g.DrawRectangle(
                    m_selectionpen,
                    new Rectangle(
                        0,
                        0,
                        (int)Math.Round(size.Width - 1),
                        (int)Math.Round(size.Height - 1)
                        ));
        }

        public abstract void Draw(Graphics g, int page, bool print);

        public virtual string HtmlCopyString()
        {
            return string.Empty;
        }

        public virtual void OnMouseDown(MouseEventArgs e, Control c)
        {
            // Each press toggles the selection through the Selected setter, which raises
            // SelectedChanged; elements that are not selectable ignore the press.
            if (Selectable)
                Selected = !Selected;
        }

        public virtual void OnMouseHover(EventArgs e, Control c)
        {
        }

        public virtual void OnMouseMove(MouseEventArgs e, Control c)
        {
        }

        public virtual void OnMouseUp(MouseEventArgs e, Control c)
        {
        }

        /// <summary>
        /// 縦横を反転させるか
        /// </summary>
        public SizeF Orientation(SizeF s, bool landscaped)
        {
            // Swaps only when the element wants landscape and the caller's size is not already
            // landscaped; for example, 100×200 becomes 200×100.
            if (Landscape && !landscaped)
                return new SizeF(s.Height, s.Width);
            return s;
        }

        /// <summary>
        /// 縦横を反転させるか
        /// </summary>
        public Size Orientation(Size s, bool landscaped)
        {
            if (Landscape && !landscaped)
                return new Size(s.Height, s.Width);
            return s;
        }

        public abstract void render(RenderLayoutArgs r);

        /// <summary>
        /// Unlike the Selected setter, this raises the event unconditionally and with whatever
        /// sender a subclass passes.
        /// </summary>
        protected void RaiseSelectedChanged(RenderInfo sender)
        {
            SelectedChanged?.Invoke(sender);
        }
        /// <summary>
        /// 指定した区切り文字で区切られたテキストです。
        /// </summary>
        /// <param name="separator">列区切り文字</param>
        /// <returns>表示用のテキスト。クリップボード格納用の文字列です。</returns>
        public virtual string TextCopyString(char separator)
        {
            return string.Empty;
        }

        static RenderInfo()
        {
            // The pen is 3 pixels wide and uses a red diagonal hatch on a transparent background,
            // so content under the outline stays partly visible.
            m_selectionpen = new Pen(new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.ForwardDiagonal, Color.Red, Color.Transparent), 3);
        }
    }
}
