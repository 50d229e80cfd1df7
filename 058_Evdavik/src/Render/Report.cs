/*
 * Holds an ordered list of sections whose paragraphs flatten into one statement list, lays those
 * statements out onto printed pages and draws them page by page. A HeadedPrintDocument attached
 * with SetPrintDocument drives it: BeginPrint resets the page table, the first PrintContent call
 * lays out all statements, and every call draws the items recorded for its page. Refresh events of
 * sections added through the constructors or Append are re-raised as the report's Refresh.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Drawing.Imaging;
using Microsoft.VisualBasic;
using Evdavik.Documents;
using Evdavik.Services;
using Evdavik.Basics;

namespace Evdavik.Render
{
    public sealed class Report : IDisposable
    {

        private readonly List<Section> m_sections;
        /// <summary>
        /// Page table indexed by page number. Slot 0 is an empty placeholder, so real pages start
        /// at 1, and skipped numbers stay null; the table is null until OnBeginPrint runs.
        /// </summary>
        private List<RenderPageInfo> m_pageinfo;
        private HeadedPrintDocument m_pdoc;
        /// <summary>
        /// Only TriState.True counts as landscape in the checks below; False and UseDefault both
        /// print upright.
        /// </summary>
        private Microsoft.VisualBasic.TriState m_landscape;
        public readonly List<object> abos;

        public delegate void RefreshEventHandler(Report sender);

        public event RefreshEventHandler Refresh;

        /// <summary>
        /// Builds a new array on each read, with paragraphs in section order.
        /// </summary>
        public Paragraph[] Paragraphs
        {
            get { return m_sections.SelectMany(x => x.Paragraphs).ToArray(); }
        }
        /// <summary>
        /// Skips placeholder slot 0, so element k is page k+1.
        /// </summary>
        public RenderPageInfo[] PageInfo
        {
            get { return m_pageinfo.Skip(1).ToArray(); }
        }
        public Section[] Sections
        {
            get { return m_sections.ToArray(); }
        }
        public bool AlwaysRecreate
        {
            get { return Paragraphs.Any(x => x.AlwaysRecreate); }
        }
        public Microsoft.VisualBasic.TriState landscape
        {
            get { return m_landscape; }
        }

        /// <summary>
        /// For each paragraph, finds the page holding render page 0 of its first statement, using
        /// the paragraph's offset n into the flat statement list. Example: paragraphs with 2 and 3
        /// statements have offsets 0 and 2. A paragraph with no statements shares its offset with
        /// the next paragraph, and a paragraph that is not found keeps 0.
        /// </summary>
        public int[] ParagraphPages
        {
            get
            {
                var s = Paragraphs;
                var v = new int[s.Length];

                int n = 0;
                for (int c = 0; c < s.Length; c += 1)
                {
                    // foreach page
                    for (int p = 0; p < PageInfo.Length; p += 1)
                    {
                        // foreach item
                        for (int i = 0; i < PageInfo[p].items.Count; i += 1)
                        {
                            if (n == PageInfo[p].items[i].renderinfoindex && PageInfo[p].items[i].renderpage == 0)
                            {
                                v[c] = PageInfo[p].pagenumber;
                                break;
                            }
                        }
                    }
                    // Moves the offset past this paragraph's statements, in the same order that
                    // Statements() flattens them.
                    n += s[c].Statements().Length;
                }
                return v;
            }
        }

        public Report()
        {
            abos = new List<object>();
            m_sections = new List<Section>();
        }

        /// <summary>
        /// Subscribes to the section's Refresh so that its changes reach this report's Refresh.
        /// </summary>
        public Report(Section Section) : this()
        {
            m_sections.Add(Section);
            Section.Refresh += OnRefreshSection;
        }

        public Report(Paragraph paragraph) : this(new Section())
        {
            m_sections[0].Add(paragraph);
        }

        /// <summary>
        /// Wraps a single statement in a new paragraph inside a new section.
        /// </summary>
        public Report(RenderInfo ri) : this(new Paragraph(ri))
        {
        }

        public void Add(Section section)
        {
            m_sections.Add(section);
        }

        private void AddSections(IEnumerable<Section> s)
        {
            m_sections.AddRange(s);
            foreach (var item in s) item.Refresh += OnRefreshSection;
        }

        /// <summary>
        /// When this report already has sections, the incoming first section is merged into this
        /// report's last one, unless the first paragraph of that last section sets
        /// SectionBreakAfter or the incoming first paragraph sets SectionBreakBefore. The remaining
        /// incoming sections are added unchanged and hooked for Refresh.
        /// </summary>
        public void Append(Report Report)
        {
            var s = Report?.Sections;
            if (s != null && s.Length > 0)
            {
                if (m_sections.Count == 0) AddSections(s);
                else if (!(m_sections[m_sections.Count - 1].Paragraphs[0].SectionBreakAfter | s[0].Paragraphs[0].SectionBreakBefore))
                {
                    m_sections[m_sections.Count - 1].Merge(s[0]);
                    if (s.Length > 1) AddSections(new List<Section>(s).GetRange(1, s.Length - 1));
                }
                else AddSections(s);
            }
        }

        public void Clear()
        {
            m_sections.Clear();
        }

        /// <summary>
        /// Disposes only the paragraphs that implement IDisposable.
        /// </summary>
        public void Dispose()
        {
            foreach (var item in Paragraphs.OfType<IDisposable>()) item.Dispose();
        }

        /// <summary>
        /// Resets the table to a single null slot 0 at the start of each print run, so print() sees
        /// Count &lt;= 1 and lays the report out again.
        /// </summary>
        public void OnBeginPrint(object sender, PrintEventArgs e)
        {
            if (m_pageinfo != null) m_pageinfo.Clear();
            else m_pageinfo = new List<RenderPageInfo>();
            m_pageinfo.Add(null);
        }

        private void OnPrintContent(HeadedPrintDocument sender, HeadedPrintDocument.PrintContentEventArgs e)
        {
            // A report without statements draws nothing and leaves HasMore unchanged.
            if (Statements().Length > 0) print(e);
        }
        private void OnRefresh()
        {
            Refresh?.Invoke(this);
        }

        private void OnRefreshSection(Section sender) => OnRefresh();

        private void print(HeadedPrintDocument.PrintContentEventArgs e)
        {
            var gs = e.graphics.Save();
            var d = e.graphics;

            var s = Statements();

            // First page of a run: lay out every statement once, then fire each paragraph's
            // OnRenderingReady.
            if (m_pageinfo.Count <= 1)
            {
                // In a landscape report, statements are reset to upright, so the per-statement
                // rotation below is skipped for them.
                if (landscape == Microsoft.VisualBasic.TriState.True)
                    foreach (var item in s) item.Landscape = false;

                // The returned count includes slot 0, so it is one more than the number of pages
                // laid out.
                m_pdoc.pagecount = RenderPrinting(d, new SizeF(e.bounds.Width, e.bounds.Height));

                // Call now ready event here
                foreach (var item in Paragraphs) item.OnRenderingReady(this);
            }

            if (m_pageinfo.Count > 0)
            {
                d.TranslateTransform(e.bounds.X, e.bounds.Y);

                // The print page number indexes the table directly; a null slot means layout
                // placed nothing on that page.
                var p = m_pageinfo[e.page];
                if (p == null) throw new InvalidOperationException(_CentralServices.Translator(Central.Instance)["unpreparedpage"]);

                foreach (var item in p.items)
                {
                    var ri = s[item.renderinfoindex];
                    var scale = ri.PrintScale;
                    var gs1 = d.Save();
                    // Upright unless the statement is landscape and the report is not. A statement
                    // that fits is centred horizontally: bounds width 800 and statement width 600
                    // give an offset of 100. Wider statements start at the left edge.
                    if (!(ri.Landscape & landscape != Microsoft.VisualBasic.TriState.True))
                    {
                        var wid = 0;
                        if (ri.size.Width <= e.bounds.Width) wid = (int)Math.Round((double)((e.bounds.Width - ri.size.Width) / 2F));
                        d.TranslateTransform(wid, 0);
                    }
                    else
                    {
                        // Landscape statement: rotate a quarter turn counter-clockwise and shift
                        // it so that it is centred across the page height.
                        var wid = 0;
                        if (ri.size.Width <= e.bounds.Height) wid = checked((int)Math.Round((double)((e.bounds.Height - ri.size.Width) / 2F)));
                        d.RotateTransform(-90);
                        d.TranslateTransform(-e.bounds.Height + wid, 0);
                    }
                    // Scaling is added after positioning, so the centring offsets stay in unscaled
                    // page units.
                    d.ScaleTransform(scale, scale);
                    ri.Draw(d, item.renderpage, true);
                    // Restoring here keeps rotation and scale out of the next item, while the
                    // advance below accumulates across items.
                    d.Restore(gs1);
                    // Items on one page stack in turn, landscape ones along x and others down y,
                    // each advancing by its render page height rounded up plus its bottom padding.
                    if (ri.Landscape)
                        d.TranslateTransform((int)Math.Ceiling((double)ri.pagesize(item.renderpage).Height) + ri.padding.Bottom, 0);
                    else
                        d.TranslateTransform(0, (int)Math.Ceiling((double)ri.pagesize(item.renderpage).Height) + ri.padding.Bottom);
                }
                // More pages follow only if the next slot exists and layout filled it.
                e.HasMore = e.page + 1 < m_pageinfo.Count && m_pageinfo[e.page + 1] != null;
                d.Restore(gs);
            }
        }

        /// <summary>
        /// Greedy layout: size holds the space still free on the current page, each statement is
        /// rendered against it, and its render pages are recorded on pages by statement index.
        /// OnBeginPrint must have created the table first, and a second layout in the same run is
        /// refused.
        /// </summary>
        public int RenderPrinting(Graphics g, SizeF bounds)
        {
            SetData();

            if (m_pageinfo.Count > 1) throw new InvalidOperationException(_CentralServices.Translator(Central.Instance)["AlreadyRendered"]);

            var size = new SizeF();
            SizeF[] prevsizes = null;
            var ri = new RenderPageInfo(1);
            var xyz = false;
            var s = Statements();

            for (int loop = 0; loop < s.Length; loop += 1)
            {
                var r = s[loop];
                // A change of orientation between neighbouring statements starts a new page, as
                // ForcePageBreakBefore does, but only when the current page already has items.
                if (loop > 0) xyz = r.Landscape != s[loop - 1].Landscape;
                if (!ri.IsEmpty() && (r.ForcePageBreakBefore || xyz))
                {
                    AddPage(ri);
                    ri = new RenderPageInfo(checked(ri.pagenumber + 1));
                }
                // An empty page starts with the full page size for this statement's orientation.
                if (ri.IsEmpty()) size = r.Orientation(bounds, landscape == Microsoft.VisualBasic.TriState.True);
                var orientation = r.Orientation(bounds, landscape == Microsoft.VisualBasic.TriState.True);
                if (prevsizes == null || loop >= prevsizes.Length || prevsizes[loop].IsEmpty || size.Height < prevsizes[loop].Height)
                    r.render(new RenderLayoutArgs(g, size.Width, size.Height, orientation.Height, true));
                else
                {
                    var sz = prevsizes[loop];
                    r.render(new RenderLayoutArgs(g, sz.Width, sz.Height, orientation.Height, true));
                }
                int pageoffset = 0;
                // Single-page statement: it moves to a fresh page when its scaled height exceeds
                // the free space, e.g. 300 free and height 400 at scale 1. A statement on an empty
                // page stays there even if it overflows.
                if (r.PageSpan <= 1)
                {
                    if (size.Height < r.size.Height * r.PrintScale & !ri.IsEmpty())
                    {
                        AddPage(ri);
                        ri = new RenderPageInfo(checked(ri.pagenumber + 1));
                        size = r.Orientation(bounds, landscape == Microsoft.VisualBasic.TriState.True);
                    }
                    ri.AddItem(loop, pageoffset);
                }
                else
                {
                    // Multi-page statement: render page 0 goes on the current page and each
                    // further render page on its own new page. With PageSpan 3, the page holding
                    // render page 2 stays open for following statements.
                    ri.AddItem(loop, 0);
                    var loopTo1 = checked(r.PageSpan - 1);
                    pageoffset = 1;
                    for (; pageoffset <= loopTo1; pageoffset = checked(pageoffset + 1))
                    {
                        AddPage(ri);
                        ri = new RenderPageInfo(checked(ri.pagenumber + 1));
                        ri.AddItem(loop, pageoffset);
                    }
                    // Free space restarts at a full page before the last part's height is taken
                    // off below.
                    size = r.Orientation(bounds, landscape == Microsoft.VisualBasic.TriState.True);
                }
                if (!ri.IsEmpty() && r.ForcePageBreakAfter)
                {
                    AddPage(ri);
                    ri = new RenderPageInfo(checked(ri.pagenumber + 1));
                    size = r.Orientation(bounds, landscape == Microsoft.VisualBasic.TriState.True);
                }
                // Only the height of the statement's last render page, rounded up, plus its bottom
                // padding is taken from the free space.
                var padsize = r.LastPageSize;
                size.Height -= (int)Math.Ceiling((double)padsize.Height) + r.padding.Bottom;
            }
            // Closes the final page if it holds anything.
            if (!ri.IsEmpty()) AddPage(ri);
            return m_pageinfo.Count;
        }

        /// <summary>
        /// Stores a page at its own number and fills any skipped numbers with null.
        /// </summary>
        private void AddPage(RenderPageInfo ri)
        {
            while (m_pageinfo.Count <= ri.pagenumber) m_pageinfo.Add(null);
            m_pageinfo[ri.pagenumber] = ri;
        }

        public void SetData()
        {
            foreach (var p in Paragraphs) p.SetData();
        }

        public void SetDocument(IDocument doc)
        {
            foreach (var p in Paragraphs) p.Document = doc;
        }

        /// <summary>
        /// Moves the handlers from any previously attached print document to the new one, so one
        /// document drives this report, and sets that document's back-reference; null only
        /// detaches.
        /// </summary>
        public void SetPrintDocument(HeadedPrintDocument p, Microsoft.VisualBasic.TriState landscape)
        {
            if (m_pdoc != null)
            {
                m_pdoc.BeginPrint -= OnBeginPrint;
                m_pdoc.PrintContent -= OnPrintContent;
            }
            m_pdoc = p;
            if (m_pdoc != null)
            {
                p.BeginPrint += OnBeginPrint;
                p.PrintContent += OnPrintContent;
                m_pdoc.Report = this;
            }
            m_landscape = landscape;
        }

        /// <summary>
        /// Statement indexes in the page table refer to positions in this array, so it must be
        /// built in the same paragraph order every time.
        /// </summary>
        public RenderInfo[] Statements() => Paragraphs.SelectMany(x => x.Statements()).ToArray();
    }
}
