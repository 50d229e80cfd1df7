/*
 * Holds an ordered list of paragraphs and passes each paragraph's Refresh on as the section's own
 * Refresh. A listener on the section therefore hears about changes in any paragraph added by Add,
 * Insert or Merge.
 */
using Evdavik.Render;

namespace Evdavik
{
    public class Section
    {
        public Paragraph[] Paragraphs
        {
            get
            {
                // Returns a copy of the list, so callers cannot add or remove paragraphs through
                // it.
                return m_paragraphs.ToArray();
            }
        }

        public Section()
        {
            m_paragraphs = new System.Collections.Generic.List<Evdavik.Render.Paragraph>();
        }

        public void Add(Paragraph paragraph)
        {
            m_paragraphs.Add(paragraph);
            paragraph.Refresh += new Evdavik.Render.Paragraph.RefreshEventHandler(OnRefreshParagraph);
        }

        public void Insert(int index, Paragraph paragraph)
        {
            // Like Add and Merge, this subscribes to the paragraph's Refresh, so changes
            // in it are forwarded.
            m_paragraphs.Insert(index, paragraph);
            paragraph.Refresh += new Evdavik.Render.Paragraph.RefreshEventHandler(OnRefreshParagraph);
        }

        public void Merge(Section section)
        {
            // The paragraphs are shared, not cloned, and the merged section keeps its own list and
            // subscriptions. Afterwards a paragraph raises Refresh into both sections.
            m_paragraphs.AddRange(section.Paragraphs);
            foreach (var paragraph in section.Paragraphs)
                paragraph.Refresh += new Evdavik.Render.Paragraph.RefreshEventHandler(OnRefreshParagraph);
        }

        protected void OnRefresh()
        {
            Refresh?.Invoke(this);
        }

        protected void OnRefreshParagraph(Paragraph sender)
        {
            OnRefresh();
        }

        public delegate void RefreshEventHandler(Section sender);

        public event RefreshEventHandler Refresh;
        protected readonly System.Collections.Generic.List<Paragraph> m_paragraphs;
    }
}
