/*
 * Holds a document as an ordered list of paragraphs and builds it step by step. BeginParagraph
 * opens a current paragraph, AddText and AddElement append to that paragraph's last line, and
 * EndParagraph commits it to the list. Layout stacks the committed paragraphs vertically and
 * records the overall size, Draw paints them, and Reset joins wrapped lines back together so the
 * next Layout can rewrap. The lookup methods walk the element tree through ChildElements, either
 * by point for hit testing or by Name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
    public class FlowLayoutDocument : List<FlowParagraph>
    {
        /// <summary>
        /// The paragraph being built; it is null until the first BeginParagraph call, so AddText,
        /// AddElement and EndParagraph need one first.
        /// </summary>
        protected FlowParagraph m_current;
        SizeF m_size;
        public FlowLayoutDocument() : base() { }

        public void AddText(string text, CellFormat cf, bool wrapafter)
        {
            // Text goes to the last line of the current paragraph; a new FlowParagraph starts with
            // one empty line, so Last() always has a target.
            m_current.Last().Add(new FlowTextElement(text, cf, wrapafter));
        }

        public void AddElement(IFlowElement item)
        {
            m_current.Last().Add(item);
        }

        public void AddElements(IEnumerable<IFlowElement> item)
        {
            foreach (var i in item)
            {
                AddElement(i);
            }
        }

        public void BeginParagraph()
        {
            m_current = new FlowParagraph();
        }

        public  void BeginParagraph(FlowParagraph fp)
        {
            m_current = fp;
        }

        public void EndParagraph()
        {
            // A paragraph whose last line is still empty is dropped, so an open and close pair
            // with no content adds nothing.
            if (m_current.Last().Count > 0)
                this.Add(m_current);
        }

        public FlowParagraph Current => m_current;

        public void Layout(FlowLayout l)
        {
            // Paragraphs are placed top to bottom from y = 0, each keeping its own Left; for
            // heights 20 and 30 the tops are 0 and 20 and the document height is 50, while the
            // width is that of the widest paragraph.
            float pos = 0;
            float width = 0;
            foreach (var fp in this)
            {
                fp.MoveTo(new PointF(fp.Left, pos));
                fp.Layout(l);
                pos += fp.Size.Height;
                width = Math.Max(width, fp.Size.Width);
            }
            m_size = new SizeF(width, pos);
        }

        public SizeF Size { get => m_size; }

        public void Reset()
        {
            foreach (FlowParagraph p in this)
                p.Reset();
        }

        public void Draw(Graphics g)
        {
            foreach (var fp in this)
            {
                fp.Draw(g);
            }
        }


        public IFlowElement[] FromPosition(PointF pt)
        {
            List<IFlowElement> elements = new List<IFlowElement>();
            foreach (var fp in this)
            {
                FromPosition(fp, pt, elements);
            }
            // Parents are added before the children they contain, so reversing puts the most
            // deeply nested hit first and the paragraph last.
            elements.Reverse();
            return elements.ToArray();
        }

        protected void FromPosition(IFlowElement root, PointF pt, List<IFlowElement> list)
        {
            // Children are searched only when the point lies inside the parent's rectangle, so an
            // element outside its parent's bounds is never reported.
            RectangleF brect = new RectangleF(root.Location, root.Size);
            if (brect.Contains(pt))
            {
                list.Add(root);
                foreach (var item in root.ChildElements())
                {
                    FromPosition(item, pt, list);
                }
            }
        }

        public IFlowElement FindByName(string name)
        {
            foreach (var fp in this)
            {
                // The search is depth first in paragraph order and stops at the first match, so
                // with duplicate names the earliest one wins.
                var elt = FindByName(fp, name);
                if (elt != null)
                    return elt;
            }
            return null;
        }

        public IFlowElement FindByName(IFlowElement root, string name)
        {
            if (root.Name == name)
            {
                return root;
            }

            foreach (var item in root.ChildElements())
            {
                var elt = FindByName(item, name);
                if (elt != null)
                    return elt;
            }

            return null;
        }

        public IFlowElement FindParentOf(string name)
        {
            foreach (var fp in this)
            {
                var elt = FindParentOf(fp, name);
                if (elt != null)
                    return elt;
            }
            return null;
        }

        public IFlowElement FindParentOf(IFlowElement root, string name)
        {
            // This is only reachable for a top-level paragraph, because deeper calls are made only
            // for children whose name did not match; a matching paragraph therefore yields null.
            if(root.Name == name)
            {
                return null; // The root is the parent, we cannot go higher
            }

            foreach(var item in root.ChildElements())
            {
                if(item.Name == name)
                {
                    return root; // We found it... inside root
                }

                var elt = FindParentOf(item, name);
                if(elt != null )
                {
                    return elt;
                }
            }

            return null;    
        }

        /// <summary>
        /// All the elements named by the caller
        /// </summary>
        public IEnumerable<IFlowElement> NamedElements
        {
            get {
                // Builds a new list on every read, in depth-first order, and includes paragraphs
                // and lines as well as leaf elements when their Name is not empty.
                List<IFlowElement> elements = new List<IFlowElement>();

                foreach (var para in this)
                    ChildNamedElements(para, elements);

                return elements;
            }
        }
        private void ChildNamedElements(IFlowElement root, List<IFlowElement> elements)
        {
            if (!string.IsNullOrEmpty(root.Name))
            {
                elements.Add(root);
            }

            foreach (var item in root.ChildElements())
            {
                ChildNamedElements (item, elements);
            }
        }


        /// <summary>
        /// Retrieve the list of elements at a certain position, from top to bottom
        /// </summary>
        /// <param name="pt"></param>
        /// <returns></returns>
        public IFlowElement[] this[PointF pt] => FromPosition(pt);
        /// <summary>
        /// Integer points are converted to floating point and hit-tested the same way.
        /// </summary>
        public IFlowElement[] this[Point pt] => FromPosition(new PointF(pt.X, pt.Y));
        public IFlowElement this[string name] => FindByName(name);
    }
}
