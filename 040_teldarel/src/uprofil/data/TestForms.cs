using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;

namespace teldarel.uprofil.data
{
    /// <summary>Diagnostic window: lists the members of the current document with the type of their data,
    /// leaving out the types to ignore (e.g. those without currency values).</summary>
    public class TestDocument : Form
    {
        readonly TextBox m_text = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, WordWrap = false };

        public TestDocument(Type[] typesToIgnore)
        {
            Text = "Test Document";
            Width = 600; Height = 500;
            Controls.Add(m_text);
            var doc = _DocumentsExtension.CurrentDocumentInformation(Central.Instance)?.Document;
            if (doc == null) return;
            var ignore = typesToIgnore ?? new Type[0];
            m_text.Lines = doc.Member
                .Where(m => m.DataObject != null && !ignore.Any(t => t.IsInstanceOfType(m.DataObject)))
                .Select(m => m.Name + ": " + m.DataObject.GetType().FullName).ToArray();
        }
    }

    /// <summary>Diagnostic window: shows the nodes of a navigation tree with the type of their tag.</summary>
    public class TestForm : Form
    {
        readonly TreeView m_tree = new TreeView { Dock = DockStyle.Fill };

        public TestForm()
        {
            Text = "Test Nodes";
            Width = 600; Height = 500;
            Controls.Add(m_tree);
        }

        public void SetNodes(TreeView source)
        {
            m_tree.Nodes.Clear();
            foreach (TreeNode n in source.Nodes) m_tree.Nodes.Add(Copy(n));
        }

        static TreeNode Copy(TreeNode n)
        {
            var c = new TreeNode(n.Text + (n.Tag != null ? " [" + n.Tag.GetType().Name + "]" : string.Empty));
            foreach (TreeNode child in n.Nodes) c.Nodes.Add(Copy(child));
            return c;
        }
    }
}
