using System;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Properties;
using Evdavik.Render;

namespace norlebex.DuPont
{
	/// <summary>
	/// DuPont scheme of one annual statement as an indented table: return on equity from return
	/// on capital (EBIT / capital), which splits into the EBIT margin (EBIT / sales) and capital turnover
	/// (sales / capital).
	/// </summary>
	public class DuPontRenderInfo : TableRenderInfo
	{
		PropertyProvider m_ja;
		INumberFormat<double> m_currency;

		/// <summary>(level, label key, position, percent)</summary>
		static readonly Tuple<int, string, bool>[] s_lines =
		{
			Tuple.Create(0, "EigenkapitalrenditeVorSteuern", true),
			Tuple.Create(1, "GKR_ROCE", true),
			Tuple.Create(2, "EbitMarge", true),
			Tuple.Create(3, "EBIT", false),
			Tuple.Create(3, "umsatz", false),
			Tuple.Create(2, "KapitalumschlagOperativ", false),
			Tuple.Create(3, "umsatz", false),
			Tuple.Create(3, "BilanzSummeBereinigt", false),
		};

		public void SetData(PropertyProvider ja, INumberFormat<double> currency)
		{
			m_ja = ja;
			m_currency = currency;
		}

		public override void RenderTable(RenderLayoutArgs r)
		{
			table = new TableDef();
			if (m_ja != null)
				foreach (var l in s_lines)
				{
					var row = table.AddRow();
					row.AddCell(new string(' ', 4 * l.Item1) + Evdavik.Aggr.CulturePositionLabel.GetLabel(l.Item2), false).bold = l.Item1 == 0;
					double v;
					try { v = m_ja[l.Item2]; } catch (Exception) { v = double.NaN; }
					string text = double.IsNaN(v) || double.IsInfinity(v) ? "-"
						: l.Item3 ? v.ToString("0.0%")
						: l.Item2 == "KapitalumschlagOperativ" ? v.ToString("0.00")
						: m_currency != null ? m_currency.Format(v) : v.ToString("#,##0");
					row.AddCell(text, true);
				}
			TableStyles.DefaultTableFrame(table);
			table.Render(r.g);
		}
	}
}
