using Evdavik.Nodes;
using System.Windows.Forms;
// using norlebex.Risikomaß;
using Evdavik.Infrastructure.Attributes;
using Evdavik.BaseData;
using System.ComponentModel;

namespace Dravonix {
	/// <summary>
	/// Diese Klasse dient als Root für die Reportkatalogkategorien. 
	/// Sie enthält je nach Einstellung in DravonixData Ressort-Reports
	/// oder Ressorts.
	/// </summary>
	[Node("ReportKatalogRessorts", "Reportkatalog mit Ressorts")]
	public class ReportKatalogRoot : PrintableNavigatorNode {
		/// <summary>
		/// Hier MUSS mit etwas Chruckel gearbeitet werden, denn der Content wird
		/// erst dann gesetzt, wenn <see cref="Document"/> gesetzt ist.
		/// Deshalb: der FastWrap private, den SafeWrap in OnSetDocument erzeugen
		/// und diesen zuweisen und zum Schluss versuchen, an den Content ranzukommen
		/// und dann eine Eventhandler daran zu knüpfen. Gegebenenfalls ist der Eventhandler
		/// damit zu spät dran und die Initialisierung fehlt, aber mal sehen. Trotzdem wird
		/// mit FastWraps gearbeitet, denn wenn der Content mal vorhanden ist, haben wir
		/// die '80%-Lösung' und sparen ein paar Milisekunden und Castings ein.
		/// </summary>
		FastWrap<DravonixData> m_od;

		[ExternalSwitch("Mit CVar")]
		public static bool MitCVar = true;

		public ReportKatalogRoot() : base() {
		}

		protected override void OnSetDocument() {
			// Detaches from the previous DravonixData first, so that a change in an old document
			// cannot rebuild this tree.
			if (m_od!=null && m_od.Content!=null) {
				m_od.Content.PropertyChanged -= new PropertyChangedEventHandler(OnETChanged);
			}
		  base.OnSetDocument();
		  // The content only becomes reachable once the document is set, so the wrapper is created
		  // here.
		  m_od = new SafeWrap<DravonixData>(m_document, "NORLEBEX.DravonixData");
			if (m_od != null && m_od.Content != null) {
				m_od.Content.PropertyChanged += new PropertyChangedEventHandler(OnETChanged);
			}
		  // Rebuilds the tree because the child layout depends on ET in the new document.
		  BuildTree();
	  } // OnSetDocument

		protected void OnETChanged(object sender, PropertyChangedEventArgs args) {
			// Other property changes leave the tree untouched.
			if (args.PropertyName == "ET") {
				BuildTree();
			}
		} // OnETChanged

		protected void BuildTree() {
			// Clears first, so that with no DravonixData the tree ends up empty and not stale.
			Nodes.Clear();
			if (m_od == null || m_od.Content == null) {
				return;
			}
			foreach (Ressort r in DravonixExtension.Katalog.Ressorts) {
				// The Ressorts flag takes precedence. If none of the three unit flags is set, no
				// Ressort entries appear.
				if ((m_od.Content.ET & ErgebnisType.Ressorts) != 0) {
					Nodes.Add(new ReportKatalogRessortReport(r, m_od.Content.ET));
				}
				else if ((m_od.Content.ET & (ErgebnisType.Hauptabteilungen | ErgebnisType.Abteilungen)) != 0) {
					Nodes.Add(new ReportKatalogRessort(r, m_od.Content.ET));
				}
			}
			if ((m_od.Content.ET & ErgebnisType.Gesamt) != 0) {
				// A null unit stands for the overall report.
				Nodes.Add(new ReportAbteilungNode(null) { Text = "Gesamt" });
			}
			if (MitCVar) {
				Nodes.Add(new ReportOverviewNode() { Text = "Übersicht" });
			}
			// The nodes are new and have no document yet, so it is assigned last.
			foreach (object o in Nodes) { 
				((FormNode)o).Document = m_document;
			}
		} // BuildTree
	} // class ReportKatalogRoot
} // namespace Dravonix
