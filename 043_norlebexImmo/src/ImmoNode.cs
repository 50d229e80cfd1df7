using System.Windows.Forms;
using Evdavik.Commands;
using Evdavik.Nodes;
using Evdavik.Undo;

namespace norlebex.Immo
{
	/// <summary>Tree node (type name "Immo") editing the document's property model in the graph editor ImmoWindow.</summary>
	[Node("Immo", "Immobilien")]
	public class ImmoNode : FormNode
	{
		ImmoWindow m_window;

		public override Control control()
		{
			if (m_window == null)
			{
				m_window = new ImmoWindow { ShapeTemplate = ShapeTemplate.OnlyInstance, Commands = CommandAgent.Main };
				m_window.SetUndoStack(new CommandStack());
			}
			return m_window;
		}

		public override void ToForm()
		{
			base.ToForm();
			((ImmoWindow)control()).SetDocument((ImmoDoc)m_document["NORLEBEX.IMMO"]);
		}
	}
}
