using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Services;
using Telerik.WinControls.UI;

namespace Evdavik.Aggr.TreeHelper
{
	/// <summary>
	/// The positions a picker offers: the positions of the plan template that pass the filter
	/// (e.g. only writeable ones), grouped into tree nodes by their first name part.
	/// </summary>
	public class PositionTreeHelper
	{
		readonly Func<PropertyValueTemplate, bool> m_filter;
		readonly IDocument m_doc;

		public PositionTreeHelper(IDocument doc, Func<PropertyValueTemplate, bool> filter)
		{
			m_doc = doc;
			m_filter = filter ?? (x => true);
		}

		/// <summary>Templates to choose from; without a plan template the list is empty.</summary>
		public virtual IEnumerable<PropertyValueTemplate> Templates()
		{
			var pt = Evdavik.Central.Instance?.GlobalTemplates()?.plantemplate;
			return pt == null ? Enumerable.Empty<PropertyValueTemplate>() : pt.GetTemplates().Where(m_filter);
		}

		/// <summary>The templates' names (Key) with their labels (Value; the name where none), by label.</summary>
		public IEnumerable<KeyValuePair<string, string>> Names() => Templates().Select(t => new KeyValuePair<string, string>(t.Name, Tools.TemplateAttributes.Label(t) ?? t.Name))
			.OrderBy(p => p.Value, StringComparer.CurrentCultureIgnoreCase);

		// a picker over given result positions: the tree follows their hierarchy
		readonly IEnumerable<PositionList.DisplayPosition> m_positions;
		readonly bool m_expand;

		/// <summary>Offers the given positions (node text = label, node name = position name); expand opens all groups.</summary>
		public PositionTreeHelper(IEnumerable<PositionList.DisplayPosition> positions, bool expand) : this((IDocument)null, null)
		{
			m_positions = positions?.ToList();
			m_expand = expand;
		}

		public void Fill(TreeNodeCollection nodes)
		{
			if (m_positions != null) { Fill(nodes, m_positions); return; }
			foreach (var p in Names()) nodes.Add(p.Key, p.Value);
		}

		void Fill(TreeNodeCollection nodes, IEnumerable<PositionList.DisplayPosition> positions)
		{
			foreach (var p in positions)
			{
				var node = nodes.Add(p.Name, p.Label);
				Fill(node.Nodes, p.Children);
				if (m_expand) node.Expand();
			}
		}
	}

	/// <summary>
	/// Position picker on a drop-down button: a click opens the tree of positions, choosing a node
	/// sets Selected and the button text, its label (callers listen to TextChanged). "(keine)" clears it.
	/// </summary>
	public class TreeEditorElement
	{
		protected readonly RadDropDownButton m_button;
		readonly ToolStripDropDown m_dropdown = new ToolStripDropDown { AutoClose = true };
		string m_selected;

		public TreeEditorElement(RadDropDownButton button)
		{
			m_button = button;
			TreeView = new TreeView { Width = 260, Height = 300, HideSelection = false };
			m_dropdown.Items.Add(new ToolStripControlHost(TreeView) { AutoSize = false, Size = TreeView.Size });
			TreeView.NodeMouseClick += (s, e) => { if (e.Node.Nodes.Count == 0) { Choose(e.Node); m_dropdown.Close(); } };
			m_button.Click += (s, e) => m_dropdown.Show(m_button, 0, m_button.Height);
		}

		PositionTreeHelper m_helper;
		/// <summary>The positions offered; setting it empties the tree (fixed entries are added after it, before Initialize).</summary>
		public PositionTreeHelper Helper { get { return m_helper; } set { m_helper = value; TreeView.Nodes.Clear(); } }
		public TreeView TreeView { get; }

		/// <summary>Fills the tree from the helper (after any fixed entries already added).</summary>
		public void Initialize()
		{
			Helper?.Fill(TreeView.Nodes);
		}

		public string Selected
		{
			get { return m_selected; }
			set { m_selected = value; m_button.Text = value != null ? CulturePositionLabel.GetLabel(value) : TreeView.Nodes.Count > 0 ? TreeView.Nodes[0].Text : string.Empty; }
		}

		void Choose(TreeNode node) => Selected = node.Index == 0 && node.Parent == null && node.Name.Length == 0 ? null : node.Name;
	}

	/// <summary>The picker as used on a stand-alone button.</summary>
	public class TreeEditorElementButton : TreeEditorElement
	{
		public TreeEditorElementButton(RadDropDownButton button) : base(button) { }
	}

	/// <summary>Offers the helper's positions as the choices of a combo-box column of a grid.</summary>
	public class TreeInGridHelper
	{
		public TreeInGridHelper(RadGridView grid, string column, PositionTreeHelper helper)
		{
			Grid = grid;
			Helper = helper;
			if (grid.Columns[column] is GridViewComboBoxColumn c) { c.DisplayMember = "Value"; c.ValueMember = "Key"; c.DataSource = helper.Names().ToList(); }
		}

		public RadGridView Grid { get; }
		public PositionTreeHelper Helper { get; }
	}
}
