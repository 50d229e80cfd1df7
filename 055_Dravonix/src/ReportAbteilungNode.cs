using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Elements.Table;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;
using Evdavik.Sim;

namespace Dravonix {
	/// <summary>
	/// Report node of one organisational unit of the catalogue (Ressort/HA/Abteilung); a null unit
	/// stands for the overall report. It shows the unit's simulated result "__AO__"+name of the
	/// Dravonix frame (RenderAbteilungErgebnis).
	/// </summary>
	public class ReportAbteilungNode : PrintableRenderedNode {
		public Named Unit { get; }

		public ReportAbteilungNode(Named unit) : base() {
			Unit = unit;
			if (unit != null) Text = unit.Label;
		}

		/// <summary>The units the report lists (the overall result is the empty name).</summary>
		protected virtual IEnumerable<Named> Units => new[] { Unit ?? new Named { name = "", Label = Text } };

		public override Paragraph CreateRenderInfo(bool printing) => new Paragraph(new RenderAbteilungErgebnis(), this);

		public override void SetData(Paragraph ri) => ((RenderAbteilungErgebnis)ri[0]).SetData(m_document, Units);

		protected override void OnSetDocument() {
			base.OnSetDocument();
			foreach (object o in Nodes) ((FormNode)o).Document = m_document;
		}
	}

	/// <summary>
	/// Table of the simulated results of organisational units: for each unit and simulated year the mean,
	/// the deviation and the quantile of each requested level, with "Mit CVar" also the CVaR of each level.
	/// A unit the run did not request (DravonixData.ET) is left out.
	/// </summary>
	public class RenderAbteilungErgebnis : TableRenderInfo {
		Findings m_findings;
		RDoc m_doc;
		Named[] m_units = new Named[0];

		public void SetData(IDocument doc, IEnumerable<Named> units) {
			m_doc = new RDoc(doc);
			m_findings = doc.Member.ContainsKey(Evdavik.Aggr.SimResult.Findings.ID) ? _AggrServicesExtension.Findings(doc) : null;
			m_units = units.ToArray();
		}

		public override void RenderTable(RenderLayoutArgs r) {
			table = new TableDef();
			var niveaus = _Framework.NiveausRequested(Central.Instance).Niveaus.ToArray();
			var rows = m_findings == null ? new (Named, int, Result)[0]
				: (from u in m_units from y in Enumerable.Range(0, m_findings.MaxPeriods)
				   let res = m_findings.Result["__AO__" + u.name, y, 0] where res != null select (u, y, res)).ToArray();
			if (rows.Length == 0) {
				table.align = ContentAlignment.MiddleCenter;
				table.AddRow().AddCell(Central.Instance.Translator()["Simulation.Missing"]);
				table.Columns[0].fixedwidth = (int)Math.Round(r.pagewidth) - 5;
				table.Render(r.g);
				return;
			}
			table.align = ContentAlignment.MiddleRight;
			var head = table.AddRow();
			head.CopyProperties(TableStyles.Header);
			head.align = ContentAlignment.MiddleCenter;
			foreach (var h in new[] { "Einheit", "Jahr", "Mittelwert", "Std.-Abw." }
				.Concat(niveaus.Select(n => string.Format("Quantil {0:0.#%}", n)))
				.Concat(ReportKatalogRoot.MitCVar ? niveaus.Select(n => string.Format("CVaR {0:0.#%}", n)) : new string[0]))
				head.AddCell(h);
			head.endheader = true;
			var currency = m_doc.currency;
			foreach (var (unit, year, res) in rows) {
				var row = table.AddRow();
				row.AddCell(unit.Label).align = ContentAlignment.MiddleLeft;
				row.AddCell(year < m_doc.planungen.Length ? m_doc.planungen[year].jahrgang.ToString() : "+" + year);
				row.AddCell(currency.Format(res.mw));
				row.AddCell(currency.Format(res.mabw));
				foreach (var n in niveaus) row.AddCell(currency.Format(res.Quantilwert(n)));
				if (ReportKatalogRoot.MitCVar)
					foreach (var n in niveaus) row.AddCell(currency.Format(res.CVar(n)));
			}
			TableStyles.DefaultTableFrame(table);
			table.KeepAllTogether();
			table.Render(r.g);
		}
	}
}
