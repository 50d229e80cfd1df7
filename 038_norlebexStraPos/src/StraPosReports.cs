using System;
using System.Drawing;
using System.Linq;
using Evdavik;
using Evdavik.Elements.Table;
using Evdavik.Render;
using Evdavik.Services;
using FullAmpelCell = norlebex.GFAnalyse.FullAmpelCell;

namespace norlebex.StraPos
{
	/// <summary>Common rows of the strategy reports: every dimension of the inventory's groups, optionally only those of one perspective.</summary>
	public abstract class StrategieTabelle : TableRenderInfo
	{
		protected Strategieinventar m_si;
		protected Strategien m_katalog;
		public void SetData(Strategieinventar si, Strategien katalog) { m_si = si; m_katalog = katalog; }
		public void SetData(Strategieinventar si) => SetData(si, null);
		protected static ILocalizeString L => Central.Instance.Translator();

		protected TableDef Begin(RenderLayoutArgs p, params string[] header)
		{
			table = new TableDef { align = ContentAlignment.TopLeft };
			var row = table.AddRow();
			foreach (var h in header) row.AddCell(h);
			row.CopyProperties(TableStyles.Title);
			return table;
		}

		protected void End(RenderLayoutArgs p) { TableStyles.DefaultTableFrame(table); table.Render(p.g); }
	}

	/// <summary>One perspective of the balanced scorecard (S, G, W, K): its dimensions with target, actual value, traffic light of the latest reading and KPI.</summary>
	public class RenderScorecard : StrategieTabelle
	{
		readonly string m_perspektive; readonly bool m_kompakt;
		public RenderScorecard(string perspektive, bool kompakt) { m_perspektive = perspektive; m_kompakt = kompakt; }

		public override void RenderTable(RenderLayoutArgs p)
		{
			Begin(p, L["SPos.Perspektive." + m_perspektive], L["SPos.Soll"], L["SPos.Ist"], "", m_kompakt ? "" : L["VC.Kennzahl"]);
			if (m_si != null && m_katalog != null)
				foreach (var d in m_si.groups(m_katalog).SelectMany(g => g.dimensionen)
					.Where(d => string.Equals(m_katalog.Perspektive(d.nr), m_perspektive, StringComparison.OrdinalIgnoreCase)))
				{
					var row = table.AddRow();
					row.AddCell(d.bezeichnung());
					row.AddCell(d.soll.ToString());
					row.AddCell(d.ist.ToString());
					row.AddCell(new FullAmpelCell(d.Ampel(d.LetzterMesswert()), ""));
					row.AddCell(m_kompakt ? "" : d.kennzahl ?? "");
				}
			End(p);
		}
	}

	/// <summary>Strategy cockpit: target against actual per dimension with the gap, the light of the latest KPI reading and the steering need.</summary>
	public class RenderSollIst : StrategieTabelle
	{
		public override void RenderTable(RenderLayoutArgs p)
		{
			Begin(p, L["VC.Bezeichnung"], L["SPos.Soll"], L["SPos.Ist"], L["SPos.Abweichung"], "", L["SPos.Steuerungsbedarf"]);
			if (m_si != null && m_katalog != null)
				foreach (var g in m_si.groups(m_katalog))
				{
					table.AddRow().AddCell(m_katalog.Kategorie(g.name));
					foreach (var d in g.dimensionen)
					{
						var row = table.AddRow();
						row.AddCell(d.bezeichnung());
						row.AddCell(d.soll.ToString());
						row.AddCell(d.ist.ToString());
						row.AddCell((d.ist - d.soll).ToString());
						row.AddCell(new FullAmpelCell(d.Ampel(d.LetzterMesswert()), ""));
						row.AddCell(d.steuerungsbedarf().ToString("0.#"));
					}
				}
			End(p);
		}
	}

	/// <summary>Monitoring of the measures: every measure of every dimension with its status and costs.</summary>
	public class RenderMassnahmeueberwachung : StrategieTabelle
	{
		public override void RenderTable(RenderLayoutArgs p)
		{
			Begin(p, L["VC.Bezeichnung"], L["VC.Status"], L["VC.Einfuehrungskosten"], L["VC.AngefalleneKosten"]);
			if (m_si != null)
				foreach (var g in m_si._groups_ ?? new StrategieGroupInventar[0])
					foreach (var d in g.dimensionen)
						foreach (var m in d.massnahmen.list)
						{
							var row = table.AddRow();
							row.AddCell(d.bezeichnung() + ": " + m.bezeichnung);
							row.AddCell(m.statustext());
							row.AddCell(m.Einfuehrungskosten.ToString("N0"));
							row.AddCell(m.Angefallenekosten.ToString("N0"));
						}
			End(p);
		}
	}
}
