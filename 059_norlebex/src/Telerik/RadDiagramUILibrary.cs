using System;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.Windows.Diagrams.Core;

namespace Telerik.WinControls.RadDiagramUILibrary.UI
{
	/// <summary>A shape was dropped on another: the handler may connect them (result = the new connection).</summary>
	public class ConnectionNeededArgs
	{
		public ConnectionNeededArgs(IShape source, IShape target) { Source = source; Target = target; }
		public IShape Source { get; }
		public IShape Target { get; }
		public RadDiagramConnection result;
	}

	public delegate void ConnectionNeededHandler(ConnectionNeededArgs args);

	/// <summary>Dragging a shape onto another asks (ConnectionNeeded) for a connection between them.</summary>
	public class MyDraggingService : DraggingService
	{
		public MyDraggingService(RadDiagramElement graph) : base(graph) { }

		public event ConnectionNeededHandler ConnectionNeeded;

		public override void CompleteDrag(IShape source, IShape target)
		{
			if (source == null || target == null || ReferenceEquals(source, target)) return;
			ConnectionNeeded?.Invoke(new ConnectionNeededArgs(source, target));
		}
	}

	/// <summary>Colour of selected diagram items.</summary>
	public class SelectionColorService
	{
		public SelectionColorService(RadDiagramElement graph) { Graph = graph; }
		public RadDiagramElement Graph { get; }
		public Color SelectionColor { get; set; } = Color.Orange;
	}

	/// <summary>The tools page of the diagram's settings pane.</summary>
	public class MyPageViewPage : RadPageViewPage
	{
		// edits the elasticity of the selected arrow (hidden while no arrow is selected)
		private readonly norlebex.Risikofaktor.FormWirkung.ConnectionPropertiesControl m_connection = new norlebex.Risikofaktor.FormWirkung.ConnectionPropertiesControl() { Dock = DockStyle.Fill, Connection = null };

		public MyPageViewPage(RadDiagramElement graph) : base("Tools")
		{
			Graph = graph;
			Controls.Add(m_connection);
			graph.SelectionChanged += (s, e) =>
			{
				m_connection.Connection = graph.SelectedItem as RadDiagramConnection;
				m_connection.Elasticity = m_connection.Connection?.Content as norlebex.Jitter.RFElast;
			};
		}

		public RadDiagramElement Graph { get; }
	}

	public delegate void DropItemHandler(RadItemDragDropManager sender, object item);

	/// <summary>Drags the items of a list onto a diagram; a drop raises DropItem with the list item.</summary>
	public class RadItemDragDropManager
	{
		private readonly RadListControl m_source;
		private readonly Control m_target;

		public RadItemDragDropManager(RadListControl source, Control target)
		{
			m_source = source ?? throw new ArgumentNullException(nameof(source));
			m_target = target ?? throw new ArgumentNullException(nameof(target));
			m_source.MouseDown += (s, e) =>
			{
				int i = m_source.IndexFromPoint(e.Location);
				if (e.Button == MouseButtons.Left && i >= 0)
					m_source.DoDragDrop(new DataObject(typeof(RadItemDragDropManager).FullName, m_source.Items[i]), DragDropEffects.Copy);
			};
			m_target.AllowDrop = true;
			m_target.DragEnter += (s, e) => e.Effect = e.Data.GetDataPresent(typeof(RadItemDragDropManager).FullName) ? DragDropEffects.Copy : DragDropEffects.None;
			m_target.DragDrop += (s, e) =>
			{
				var item = e.Data.GetData(typeof(RadItemDragDropManager).FullName);
				if (item != null) OnDrop(item);
			};
		}

		public event DropItemHandler DropItem;

		/// <summary>Drops the item on the target, as the mouse does.</summary>
		public void OnDrop(object item) => DropItem?.Invoke(this, item);
	}
}

namespace Telerik.WinControls.UI.Diagrams
{
	/// <summary>Named colours of the diagram (as System.Drawing colours).</summary>
	public static class Colors
	{
		public static Color Gold => Color.Gold;
		public static Color White => Color.White;
	}
}
