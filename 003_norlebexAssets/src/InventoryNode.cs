/*
 * Builds a navigator tree that mirrors the catalog's article classification. Groups with children
 * become nested InventoryNode instances, and leaf groups become InventoryGroupNode entries keyed
 * by name. A document assigned to the node is handed down to each direct child.
 */
using System.Windows.Forms;


using Evdavik;
using Evdavik.Nodes;

using Evdavik.Inventory;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.Assets;

[Node("Inventory", "Vermögensinventar")]
public class InventoryNode : PrintableNavigatorNode
{
    public InventoryNode()
        : this(Katalog.Def.Classification.childs)
    {
    }

    /// <summary>
    /// The recursion ends at groups whose childs is null.
    /// </summary>
    protected InventoryNode(ArticleGroup[] childs)
        : base()
    {
        foreach (ArticleGroup child in childs)
        {
            if (child.childs != null)
            {
                Nodes.Add(new InventoryNode(child.childs) { Text = child.label });
            }
            else
            {
                Nodes.Add(new InventoryGroupNode(child.name) { Text = child.label });
            }
        }
    }

    protected override void OnSetDocument()
    {
        base.OnSetDocument();
        // Sets only the direct children here; deeper levels depend on how those children handle
        // their own document.
        foreach (FormNode child in Nodes)
        {
            child.Document = m_document;
        }
    }
}
