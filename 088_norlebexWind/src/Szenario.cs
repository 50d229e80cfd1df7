/*
 * Builds tree nodes that mirror a Szenario and its cluster list, and keeps them in sync through
 * list and property change events. Each node type shares one static form across all its instances:
 * control() creates it lazily and ToForm() fills it, so control() must run before ToForm().
 * SzenarioNode stores the node last shown in m_current, so a cluster click on the shared form
 * selects the matching child node. Name changes update the node text and the program heading.
 */
using System.ComponentModel;
using System.Windows.Forms;

using Evdavik;
using Evdavik.Nodes;
using NavProgram = NavBase.Program;

namespace norlebex.Wind
{
	public class SzenarioNode : FormNode
	{
		/// <summary>
		/// Shared by every SzenarioNode, so its ClusterClicked handler is hooked only once, when it
		/// is created.
		/// </summary>
		private static FormSzenario m_form;
		/// <summary>
		/// Node most recently passed to ToForm; the click handler searches its children.
		/// </summary>
		private static SzenarioNode m_current;
		private Szenario m_szenario;
		private Windpark m_park;

		public SzenarioNode(Szenario szenario, Windpark park)
		{
			m_szenario = szenario;
			m_park = park;
			Text = m_szenario.name;

			m_szenario.PropertyChanged += new PropertyChangedEventHandler(m_szenario_PropertyChanged);

			// Child nodes are added in list order, so node index equals cluster index, which
			// cluster_ListChanged relies on.
			foreach (Cluster cl in szenario.cluster) Nodes.Add(new ClusterNode(cl, park));
			m_szenario.cluster.ListChanged += new ListChangedEventHandler(cluster_ListChanged);
		}

		private void cluster_ListChanged(object sender, ListChangedEventArgs e)
		{
			if (e.ListChangedType == ListChangedType.ItemAdded) 
			{
				// For example, a cluster added at index 2 becomes the third child node.
				Nodes.Insert(e.NewIndex, new ClusterNode(m_szenario.cluster[e.NewIndex], m_park));
			}
			else if (e.ListChangedType == ListChangedType.ItemDeleted)
			{
				// For a deletion, NewIndex holds the removed item's former position.
				Nodes.RemoveAt(e.NewIndex);
			}
			else if (e.ListChangedType == ListChangedType.ItemMoved) 
			{
				throw new System.NotSupportedException();
			}
		}

		private void m_szenario_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// Runs on any property change, unlike ClusterNode, which reacts only to "name".
			Text = m_szenario.name;
			Central.Instance.Get<NavProgram>(NavProgram.ProgramKey).UpdateHeading();
		}

		public Szenario Szenario
		{
			get { return m_szenario; }
		}

		public override Control control()
		{
			if (m_form == null) 
			{
				m_form = new FormSzenario();
				m_form.ClusterClicked += new FormSzenario.ClusterClickedHandler(m_form_ClusterClicked);
			}
			return m_form;
		}

		private void m_form_ClusterClicked( Cluster cl )
		{
			// Compares references, so only the same Cluster instance matches.
			foreach( ClusterNode cn in m_current.Nodes )
				if( (object)cn.Cluster == (object)cl )
					cn.TreeView.SelectedNode = cn;
		}

		public override void ToForm()
		{
			m_current = this;
			m_form.SetData(m_park, m_szenario);
		}
	}

	public class ClusterNode : FormNode
	{
		private static FormCluster m_form;
		private readonly Cluster m_cluster;
		private readonly Windpark m_park;

		public ClusterNode(Cluster cluster, Windpark park)
		{
			m_cluster = cluster;
			m_park = park;
			Text = cluster.name;
			cluster.PropertyChanged += new PropertyChangedEventHandler(cluster_PropertyChanged);
		}

		private void cluster_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "name")
			{
				Text = m_cluster.name;
				Central.Instance.Get<NavProgram>(NavProgram.ProgramKey).UpdateHeading();
			}
		}

		public Cluster Cluster
		{
			get { return m_cluster; }
		}

		public override Control control()
		{
			return m_form ?? (m_form = new FormCluster());
		}

		public override void ToForm()
		{
			m_form.SetData(m_park, m_cluster);
		}
	}
}
