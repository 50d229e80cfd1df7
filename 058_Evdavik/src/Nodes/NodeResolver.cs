/*
 * Finds FormNodes in a TreeView by name path and lists its navigation targets. Each lookup builds
 * a NodeSearchArg and asks every root's FormNode.FindNode, which matches a node whose
 * NodeUniqueID.name equals the joined path, ignoring case, and whose Document is the search
 * document. A search built without a document therefore matches only nodes whose Document is null.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Infrastructure.Attributes;
using HistNav;

namespace Evdavik.Nodes
{
    public class NodeResolver : INodeResolver
    {
        protected readonly TreeView Treeview;
        protected readonly Documents.IDocument m_doc;

        public NodeResolver(TreeView root)
        {
            Treeview = root;
        }

        public NodeResolver( TreeView root, Documents.IDocument doc )
        {
            Treeview = root;
            m_doc = doc;
        }

        /// <summary>
        /// Depth-first pre-order walk: a node is added before its descendants, and a node that is
        /// not an INavigateTarget is left out while its children are still visited.
        /// </summary>
        private static void EnumerateNode(TreeNodeCollection nodes, List<INavigateTarget> result)
        {
            foreach (TreeNode child in nodes.Cast<TreeNode>())
            {
                INavigateTarget target = child as INavigateTarget;
                if (target != null) result.Add(target);

                EnumerateNode(child.Nodes, result);
            }
        }

        public IEnumerable<INavigateTarget> EnumerateNodes()
        {
            var result = new List<INavigateTarget>();
            EnumerateNode(Treeview.Nodes, result);
            return result;
        }

        public static FormNode FindNode(string name, TreeView t)
        {
            return FindNode(t.Nodes, new NodeSearchArg(name));
        }

        /// <summary>
        /// Searches the whole tree from its roots, not only below sourceNode, restricted to
        /// sourceNode's Document; a node not yet in a TreeView gives null.
        /// </summary>
        public static FormNode FindNode(string name, FormNode sourceNode)
        {
            if (sourceNode.TreeView == null) return null;
            return FindNode(sourceNode.TreeView.Nodes, new NodeSearchArg(name,sourceNode.Document));
        }

        public static FormNode FindNode(ICollection nodes, string name)
        {
            return FindNode(nodes, new NodeSearchArg(name));
        }

        public static FormNode FindNode(ICollection nodes, NodeSearchArg search)
        {
            // Each entry must be a FormNode or the cast throws; the first root that yields a match
            // wins.
            foreach (FormNode child in nodes.Cast<FormNode>())
            {
                FormNode result = child.FindNode(search);
                if (result != null) return result;
            }
            return null;
        }

        /// <summary>
        /// No document is given here, unlike ResolveNode, which uses the document passed to the
        /// constructor.
        /// </summary>
        public void OnResolveNodeName(string name, out FormNode node)
        {
            node = FindNode(Treeview.Nodes, new NodeSearchArg(name));
        }

        public INavigateTarget ResolveNode(string name)
        {
            return FindNode(Treeview.Nodes, new NodeSearchArg(name,m_doc));
        }
    }
}
