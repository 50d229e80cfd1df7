/*
 * Navigator node labelled with one Ressort, holding a RisikoKatalogHA for each of its HAs.
 */
using Evdavik.Nodes;

namespace Dravonix {
	public class RisikoKatalogRessort : PrintableNavigatorNode {
		public RisikoKatalogRessort(Ressort r) : base() {
			Text = r.Label;
			foreach (HA ha in r.Hauptabteilungen) {
				Nodes.Add(new RisikoKatalogHA(ha));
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
