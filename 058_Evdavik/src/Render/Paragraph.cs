using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Evdavik.AppComposition.Markup;
using Evdavik.AppComposition.Modules;
using Evdavik.Documents;

namespace Evdavik.Render
{
    /// <summary>
    /// A group of statements (render items) that is filled by one IRendering (a node, or the
    /// paragraph itself when subclassed) and laid out together in a report.
    /// </summary>
    public class Paragraph : IRendering
    {
        protected readonly RenderCollection m_items;
        private IDocument m_document;

        public delegate void RefreshEventHandler(Paragraph sender);
        public event RefreshEventHandler Refresh;
        public delegate void RenderingReadyEventHandler(Paragraph sender, Report report);
        public event RenderingReadyEventHandler RenderingReady;

        /// <summary>Subclasses add their statements and fill them in SetData(Paragraph).</summary>
        public Paragraph() { m_items = new RenderCollection(0, this); }

        public Paragraph(RenderInfo ri, IRendering rel = null) : this(new[] { ri }, rel) { }

        /// <summary>A paragraph of the given statements (085 ReportMarakonMatrixNode passes an IEnumerable).</summary>
        public Paragraph(IEnumerable<RenderInfo> items, IRendering rel) : this(items.ToArray(), rel) { }

        public Paragraph(RenderInfo[] items, IRendering rel)
        {
            m_items = new RenderCollection(items, rel ?? this);
        }

        /// <summary>A paragraph of the given statements (052 reports).</summary>
        public Paragraph(RenderInfo first, RenderInfo second, params RenderInfo[] more) : this(new[] { first, second }.Concat(more).ToArray(), null) { }

        public IPreRender pre { get => m_items.pre; set => m_items.pre = value; }
        public bool AlwaysRecreate { get; set; }
        public bool SectionBreakBefore { get; set; }
        public bool SectionBreakAfter { get; set; }

        /// <summary>Setting the document hands it to every statement that takes one.</summary>
        public IDocument Document
        {
            get => m_document;
            set
            {
                m_document = value;
                foreach (var s in Statements().OfType<IRenderDocument>()) s.SetDocument(value);
                OnDocumentChanged();
            }
        }

        /// <summary>Called after a new document was set; subclasses rebuild what depends on it.</summary>
        public virtual void OnDocumentChanged() { }

        public RenderInfo this[int index] => m_items.data[index];
        public int Count => m_items.data.Count;

        public void Add(RenderInfo ri) => m_items.data.Add(ri);

        /// <summary>Removes all statements (before a paragraph builds them anew).</summary>
        public void ClearAll() => m_items.data.Clear();

        public RenderInfo[] Statements() => m_items.data.Where(x => x != null).ToArray();

        /// <summary>Asks the owner to fill the statements from the current document.</summary>
        public void SetData()
        {
            if (m_items.rel == this) SetData(this);
            else m_items.rel?.SetData(this);
        }

        public virtual void SetData(Paragraph ri) { }

        /// <summary>Fills and lays out the statements for the screen in the given size.</summary>
        public virtual void RenderDisplay(Graphics g, SizeF size)
        {
            SetData();
            var rla = new RenderLayoutArgs(g, size.Width, size.Height);
            if (pre != null) pre.PreRender(this, rla);
            foreach (var s in Statements()) s.render(rla);
        }

        public void OnRenderingReady(Report report) => RenderingReady?.Invoke(this, report);

        public void OnRefresh() => Refresh?.Invoke(this);
    }

    public class ParagraphCreationArguments
    {
        public ParagraphCreationArguments(bool printing, IDocument document)
        {
            Printing = printing;
            Document = document;
        }
        public bool Printing { get; }
        public IDocument Document { get; }
    }

    /// <summary>
    /// Creates the paragraph of a catalogued report type ([Report] attribute): a Paragraph
    /// subclass, or a statement (RenderInfo) wrapped in a new paragraph.
    /// </summary>
    public class ParagraphDefinition
    {
        private readonly Type m_type;

        public ParagraphDefinition(Type type) { m_type = type; }

        public Paragraph CreateParagraph(ParagraphCreationArguments args)
        {
            var ctor = m_type.GetConstructor(new[] { typeof(ParagraphCreationArguments) });
            var dctor = m_type.GetConstructor(new[] { typeof(IDocument), typeof(int) }); // reports of a document and mix (086 valuation reports): mix 0
            var o = ctor != null ? ctor.Invoke(new object[] { args }) : dctor != null ? dctor.Invoke(new object[] { args?.Document, 0 }) : Activator.CreateInstance(m_type, true);
            var p = o as Paragraph ?? new Paragraph((RenderInfo)o);
            p.Document = args?.Document;
            return p;
        }
    }

    /// <summary>The report paragraphs the module loader found (catalogue "Report").</summary>
    public static class Paragraphs
    {
        /// <summary>Returns null when no report of that name is loaded.</summary>
        public static ParagraphDefinition GetItem(string name)
        {
            if (string.IsNullOrEmpty(name)) return null;
            var loaded = Central.Instance.Get<ILoadedModules>(AppSetup.LoadedModules);
            if (loaded == null || !loaded.ReportKatalog.TryGetValue(name, out var e)) return null;
            return new ParagraphDefinition(e.type);
        }
    }
}
