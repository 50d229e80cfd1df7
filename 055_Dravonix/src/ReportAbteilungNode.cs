using Evdavik.Nodes;

namespace Dravonix {
	/// <summary>
	/// Report node of one organisational unit of the catalogue (Ressort/HA/Abteilung); a null unit
	/// stands for the overall report.
	/// </summary>
	public class ReportAbteilungNode : PrintableNavigatorNode {
		public Named Unit { get; }

		public ReportAbteilungNode(Named unit) : base() {
			Unit = unit;
			if (unit != null) Text = unit.Label;
		}

		protected override void OnSetDocument() {
			base.OnSetDocument();
			foreach (object o in Nodes) ((FormNode)o).Document = m_document;
		}
	}
}
