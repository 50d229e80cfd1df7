/*
 * Navigator node labelled with one HA, holding a RisikoAbteilungNode for each of its Abteilungen.
 */
using Evdavik.Nodes;

namespace Dravonix {
	public class RisikoKatalogHA : PrintableNavigatorNode {
		public RisikoKatalogHA(HA ha) : base() {
			Text = ha.Label;
			foreach (Abteilung a in ha.Abteilungen) {
				Nodes.Add(new RisikoAbteilungNode(a));
			}
		}

		protected override void OnSetDocument() {
			base.OnSetDocument();
			// Each child must be a FormNode, or the cast throws.
			foreach (object o in Nodes) {
				((FormNode)o).Document = m_document;
			}
		}
	}
}
