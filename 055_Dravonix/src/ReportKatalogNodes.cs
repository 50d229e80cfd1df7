using System.Linq;
using Evdavik.Nodes;
using teldarel.data;

namespace Dravonix {
	/// <summary>Ressort grouping node (no report of its own): HA reports, or HA groups of department reports.</summary>
	public class ReportKatalogRessort : PrintableNavigatorNode {
		public ReportKatalogRessort(Ressort r, ErgebnisType et) : base() {
			Text = r.Label;
			foreach (HA ha in r.Hauptabteilungen) {
				if ((et & ErgebnisType.Hauptabteilungen) != 0) Nodes.Add(new ReportKatalogHAReport(ha, et));
				else if ((et & ErgebnisType.Abteilungen) != 0) Nodes.Add(new ReportKatalogHA(ha, et));
			}
		}
		protected override void OnSetDocument() {
			base.OnSetDocument();
			foreach (object o in Nodes) ((FormNode)o).Document = m_document;
		}
	}

	/// <summary>HA grouping node (no report of its own) holding the department reports.</summary>
	public class ReportKatalogHA : PrintableNavigatorNode {
		public ReportKatalogHA(HA ha, ErgebnisType et) : base() {
			Text = ha.Label;
			foreach (Abteilung a in ha.Abteilungen) Nodes.Add(new ReportAbteilungNode(a));
		}
		protected override void OnSetDocument() {
			base.OnSetDocument();
			foreach (object o in Nodes) ((FormNode)o).Document = m_document;
		}
	}

	/// <summary>Report of one HA, with the department reports below when they are requested.</summary>
	public class ReportKatalogHAReport : ReportAbteilungNode {
		public ReportKatalogHAReport(HA ha, ErgebnisType et) : base(ha) {
			if ((et & ErgebnisType.Abteilungen) != 0)
				foreach (Abteilung a in ha.Abteilungen) Nodes.Add(new ReportAbteilungNode(a));
		}
	}

	/// <summary>Overview over all units (shown with "Mit CVar"): the whole, then each Ressort, HA and department the run requested.</summary>
	public class ReportOverviewNode : ReportAbteilungNode {
		public ReportOverviewNode() : base(null) { }
		protected override System.Collections.Generic.IEnumerable<Named> Units =>
			new[] { new Named { name = "", Label = "Gesamt" } }.Concat(DravonixExtension.Katalog.Ressorts.SelectMany(r =>
				new Named[] { r }.Concat(r.Hauptabteilungen.SelectMany(h => new Named[] { h }.Concat(h.Abteilungen)))));
	}

	/// <summary>
	/// Risks of one department of the catalogue: a risk page (RisikoCompact) for each risk whose DravonixAbteilung is the
	/// department, in the inventory's order, and FormRisikoAbteilung listing them, whose new risks belong to the department.
	/// </summary>
	public class RisikoAbteilungNode : PrintableNavigatorNode {
		public Abteilung Abteilung { get; }
		FormRisikoAbteilung m_form;
		Risikoinventar m_inventar;
		public RisikoAbteilungNode(Abteilung a) : base() {
			Abteilung = a;
			Text = a.Label;
		}
		public override System.Windows.Forms.Control control() => m_form ?? (m_form = new FormRisikoAbteilung(Abteilung.name));
		public override void ToForm() {
			base.ToForm();
			((FormRisikoAbteilung)control()).Inventar = m_inventar;
		}

		bool Mine(Risiko r) => string.Equals(r.DravonixAbteilung, Abteilung.name, System.StringComparison.OrdinalIgnoreCase);

		protected override void OnSetDocument() {
			base.OnSetDocument();
			m_inventar = norlebex.Risiken.RI.Risikoinventar.Wrap(m_document).Content;
			m_inventar.RiskBulkOperation += Rebuild;
			m_inventar.RiskInsert += (risk, before) => {
				if (!Mine(risk)) return;
				Nodes.Insert(m_inventar.Risiken.Where(Mine).ToList().IndexOf(risk), RiskNode(risk));
				m_form?.UpdateButtons(Nodes);
			};
			m_inventar.RiskDelete += risk => {
				foreach (var n in Nodes.OfType<norlebex.Risiken.IRisikoChild>().Where(n => n.Risiko == risk).ToList()) Nodes.Remove((System.Windows.Forms.TreeNode)n);
				m_form?.UpdateButtons(Nodes);
			};
			Rebuild();
		}

		void Rebuild() {
			Nodes.Clear();
			foreach (var risk in m_inventar.Risiken.Where(Mine)) Nodes.Add(RiskNode(risk));
			m_form?.UpdateButtons(Nodes);
		}

		FormNode RiskNode(Risiko risk) {
			var node = new norlebex.Risiken.RisikoCompactNode();
			((norlebex.Risiken.IRisikoChild)node).Risiko = risk;
			node.Document = m_document;
			return node;
		}
	}
}
