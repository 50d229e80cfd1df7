/*
 * Root of the risk catalogue, with one RisikoKatalogRessort per Ressort of
 * DravonixExtension.Katalog; its document is handed to each child.
 */
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;

namespace Dravonix {
	[Node("RisikoKatalogRessorts", "Risikokatalog mit Ressorts")]
	public class RisikoKatalogRoot : PrintableNavigatorNode {
		public RisikoKatalogRoot() : base() {
			// Built once here, unlike ReportKatalogRoot, which rebuilds on ET changes.
			foreach (Ressort r in DravonixExtension.Katalog.Ressorts) {
				Nodes.Add(new RisikoKatalogRessort(r));
			}
		}

		protected override void OnSetDocument() {
			base.OnSetDocument();
			foreach (object o in Nodes) {
				((FormNode)o).Document = m_document;
			}
		}
	}
}
