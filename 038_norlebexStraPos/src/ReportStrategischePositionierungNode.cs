/*
 * Builds the tree and report nodes of the strategic positioning area, reading the strategy
 * inventory from document member "NORLEBEX.SI" by config file name.
 * ReportStrategischePositionierungNode adds one ReportStrategieGruppeNode per catalog group when a
 * document is set. It also creates a FormStrategie once, whose four panels report selections back
 * to it, and turns each selection into a tree selection. ReportUeberwachung renders a monitoring
 * status paragraph from the same inventory. OnSetDocument must run before control() or SetData,
 * because both read the wrapper it creates.
 */
using System.Windows.Forms;
using norlebex.StraPos;
using Evdavik;
using Evdavik.Controls;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;


namespace norlebex.StraPos
{
	[NodeAttribute("BSC", "BSC")]
	public class ReportStrategischePositionierungNode : PrintableNode
	{
		FastWrap<Strategieinventar> m_si;
		FormStrategie form;
		private string m_configfile = "NORLEBEX.Strategien";

		[NodeSwitchAttribute("ConfigFile")]
		public string ConfigFile
		{
			get { return m_configfile; }
			set
			{
				// A null or empty value is ignored, so the node keeps its default config name.
				if (! string.IsNullOrEmpty(value))
					m_configfile = value;
			}
		}
		/// <summary>
		/// Looked up in Katalog on every read; nothing is cached.
		/// </summary>
		private Strategien Config
		{
			get { return Katalog.Strategien(ConfigFile); }
		}
		public override Control control()
		{
			if (form == null)
			{
				// The form and its handlers are made only once per node, so the same handler is
				// never attached twice.
				form = new FormStrategie(m_si.Content[ConfigFile],
					Katalog.Strategien(ConfigFile));
				form.Panel1.DimensionSelect += OnDimensionSelect;
				form.Panel2.DimensionSelect += OnDimensionSelect;
				form.Panel3.DimensionSelect += OnDimensionSelect;
				form.Panel4.DimensionSelect += OnDimensionSelect;
				form.Panel1.GroupSelect += OnGroupSelect;
				form.Panel2.GroupSelect += OnGroupSelect;
				form.Panel3.GroupSelect += OnGroupSelect;
				form.Panel4.GroupSelect += OnGroupSelect;
			}
			return form;
		}
		/// <summary>
		/// Searches two levels, the group nodes and then their children as StrategieNode. firstpage
		/// 0 selects the matching dimension node itself; firstpage 2 selects its second child. With
		/// no match the selection stays as it is.
		/// </summary>
		public void OnDimensionSelect(StrategieDimension str, int firstpage)
		{
			foreach (TreeNode n in Nodes)
			{
				foreach (StrategieNode cn in n.Nodes)
				{
					if (cn.str == str)
						TreeView.SelectedNode = firstpage == 0 ? cn : cn.Nodes[firstpage - 1];
				}
			}
		}
		/// <summary>
		/// Top-level nodes that are not ReportStrategieGruppeNode are skipped; firstpage works as
		/// in OnDimensionSelect.
		/// </summary>
		public void OnGroupSelect(StrategieGroupInventar grp, int firstpage)
		{
			foreach (TreeNode n in Nodes)
			{
				ReportStrategieGruppeNode cn = n as ReportStrategieGruppeNode;
				if (cn != null)
				{
					if (cn.gruppe == grp)
						TreeView.SelectedNode = firstpage == 0 ? n:n.Nodes[firstpage - 1];
				}
			}
		}
		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			// The wrapper is rebuilt for every new document, so the form and reports read the
			// current document's inventory.
			m_si = new FastWrap<Strategieinventar>(m_document, "NORLEBEX.SI");
			Strategieinventar si = m_si.Content[ConfigFile];
			Nodes.Clear();
			Strategien Strategie = Katalog.Strategien(ConfigFile);
			// The loop only adds groups that exist in both lists: a catalog of 4 entries with 3
			// inventory groups gives 3 nodes.
			int NG = Strategie.katalog.Length - 1;
			StrategieGroupInventar[] gruppen = si.groups(Strategie);
			for (int i = 0; i <= NG; i++)
			{
				if (i < gruppen.Length)
					Nodes.Add(new ReportStrategieGruppeNode(m_document, gruppen[i], Strategie.katalog[i], si, Config));
			}
			// The children get the document only after all of them are added; each node is treated
			// as a FormNode here.
			foreach (FormNode fn in Nodes)
				fn.Document = m_document;
		}
	}


	[NodeAttribute("Ueberwachung", "Überwachungsstatus")]
	public class ReportUeberwachung : PrintableRenderedNode
	{
		private FastWrap<Strategieinventar> si;
		private string m_configfile = "NORLEBEX.Strategien";

		[NodeSwitchAttribute("ConfigFile")]
		public string ConfigFile
		{
			get { return m_configfile; }
			set
			{
				if (!string.IsNullOrEmpty(value))
					m_configfile = value;
			}
		}

		private Strategien Config
		{
			get { return Katalog.Strategien(ConfigFile); }
		}

		public override Evdavik.Render.Paragraph CreateRenderInfo(bool printing)
		{
			return new Evdavik.Render.Paragraph(new RenderUeberwachungsstatus(), this);
		}

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			si = new FastWrap<Strategieinventar>(m_document, "NORLEBEX.SI");
		}
		
		/// <summary>
		/// Item 0 is the RenderUeberwachungsstatus made in CreateRenderInfo; it gets the inventory
		/// entry for ConfigFile.
		/// </summary>
		public override void SetData(Evdavik.Render.Paragraph ri)
		{
			((RenderUeberwachungsstatus)ri[0]).SetData(si.Content[ConfigFile]);
		}
	}
}
