/*
 * Holds a node path split from a name, plus an optional document, for FormNode.FindNode searches.
 * NodeID joins the remaining segments with backslashes, so "a.b;c" becomes "a\b\c". Hide and
 * Restore move leading segments to and from a hidden list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using HistNav;

namespace Evdavik.Nodes
{
    /// <summary>
    /// ein Such-Argument kann verschiedene weitere Kriterien 
    /// </summary>
    public class NodeSearchArg
    {
        public Evdavik.Documents.IDocument Document { get; private set; }

        private List<string> m_Hidden;
        private readonly List<string> m_NodePath;

        public string NodeID
        {
            get { return string.Join("\\", m_NodePath.ToArray()); }
        }

        public List<string> NodePath
        {
            get {return m_NodePath; }
        }

        public NodeSearchArg()
        {
            m_NodePath = new List<string>();
        }

        public NodeSearchArg(string name)
        {
            m_NodePath = new List<string>();
            // An empty name gives one empty segment, so NodePath.Count is 1; a null name throws.
            m_NodePath.AddRange(name.Split(new char[] { '\\', '.', ';' }));
        }

        public NodeSearchArg(string name, Evdavik.Documents.IDocument doc) : this(name) 
        {
            Document = doc;
        }

        public void Hide(int count)
        {
            if ( m_Hidden==null) m_Hidden = new List<string>();
            // GetRange throws when count exceeds the remaining segments.
            m_Hidden.AddRange(this.m_NodePath.GetRange(0, count));
            m_NodePath.RemoveRange(0, count);
        }

        public void Restore(int count)
        {
            // Returns the most recently hidden count segments to the front, so Restore(n) undoes
            // Hide(n); it needs an earlier Hide, since m_Hidden starts null.
            m_NodePath.InsertRange(0, m_Hidden.GetRange(m_Hidden.Count - count, count));
            m_Hidden.RemoveRange(m_Hidden.Count - count, count);
        }
    }
}
