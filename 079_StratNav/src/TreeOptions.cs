using System.Collections.Generic;
using System.Windows.Forms;
using Evdavik;

namespace StratNav
{
    /// <summary>
    /// The tree's state kept in the user setting "Tree" when the main window closes: the paths of
    /// the expanded nodes and of the selected node.
    /// </summary>
    public class TreeOptions
    {
        public static readonly SettingsKey<TreeOptions> DefaultSettingsName = "Tree";

        public List<string> Expanded { get; set; } = new List<string>();
        public string Selected { get; set; }

        public void Save(TreeView tree)
        {
            Expanded.Clear();
            Collect(tree.Nodes);
            Selected = tree.SelectedNode?.FullPath;
        }

        private void Collect(TreeNodeCollection nodes)
        {
            foreach (TreeNode node in nodes)
            {
                if (!node.IsExpanded) continue;
                Expanded.Add(node.FullPath);
                Collect(node.Nodes);
            }
        }
    }
}
