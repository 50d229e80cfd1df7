using Evdavik.Nodes;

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

	/// <summary>Overview over all units (shown with "Mit CVar").</summary>
	public class ReportOverviewNode : ReportAbteilungNode {
		public ReportOverviewNode() : base(null) { }
	}

	/// <summary>Risks of one department of the catalogue: FormRisikoAbteilung, whose new risks belong to the department.</summary>
	public class RisikoAbteilungNode : PrintableNavigatorNode {
		public Abteilung Abteilung { get; }
		FormRisikoAbteilung m_form;
		public RisikoAbteilungNode(Abteilung a) : base() {
			Abteilung = a;
			Text = a.Label;
		}
		public override System.Windows.Forms.Control control() => m_form ?? (m_form = new FormRisikoAbteilung(Abteilung.name));
		public override void ToForm() {
			base.ToForm();
			((FormRisikoAbteilung)control()).Inventar = norlebex.Risiken.RI.Risikoinventar.Wrap(m_document).Content;
		}
	}
}
