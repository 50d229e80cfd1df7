/*
 * Report node for one Ressort with one child per HA, the child type chosen by the ErgebnisType
 * flags; its document is handed down to every child.
 */
using Evdavik.Nodes;

namespace Dravonix {
	public class ReportKatalogRessortReport : ReportAbteilungNode {
		public ReportKatalogRessortReport(Ressort r, ErgebnisType et)
		: base(r) {
			// If both flags are set, Hauptabteilungen wins; with neither, the node has no
			// children.
			if ((et & ErgebnisType.Hauptabteilungen) != 0) {
				foreach (HA ha in r.Hauptabteilungen) {
					Nodes.Add(new ReportKatalogHAReport(ha, et));
				}
			}
			else if ((et & ErgebnisType.Abteilungen) != 0) {
				foreach (HA ha in r.Hauptabteilungen) {
					Nodes.Add(new ReportKatalogHA(ha, et));
				}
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
