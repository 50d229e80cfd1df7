using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using Evdavik.Elements.Table;
using teldarel.common;

namespace norlebex.StraPos.forms
{
	/// <summary>Monitoring page of a strategy dimension: review cycle, KPI and its thresholds, the measured values (table and chart) and the dimensions it builds on (cause and effect).</summary>
	public class RisikoUeberwachung : BaseControl
	{
		internal readonly ColoredTabControl CTab;
		public readonly Panel Zyklus2 = new Panel { Left = 16, Top = 40, Width = 560, Height = 24 };
		public readonly RadioCollection<int> zyklus = new RadioCollection<int>();
		public readonly TextBox bewertung = Box(72), StrategischeKennzahl = Box(100), messgroesse = Box(128), SchwelleGelb = Box(156, 80), SchwelleRot = Box(184, 80);
		public readonly HeadedTable IstWerte = new HeadedTable { Left = 16, Top = 216, Width = 360, Height = 160 };
		public readonly Evdavik.Elements.Chart.BaseChartControl LineChartControl1 = new Evdavik.Elements.Chart.BaseChartControl { Left = 384, Top = 216, Width = 300, Height = 160 };
		readonly ComboBox owner = new ComboBox { Left = 16, Top = 384, Width = 200 };
		readonly CheckedListBox parents = new CheckedListBox { Left = 224, Top = 384, Width = 460, Height = 80, CheckOnClick = true };
		StrategieDimension m_str;

		static TextBox Box(int top, int width = 560) => new TextBox { Left = 16, Top = top, Width = width };

		public RisikoUeberwachung(string[] tabitems, int cursel)
		{
			var T = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
			CTab = new ColoredTabControl(tabitems, cursel) { Left = 16, Top = 4 };
			int x = 0;
			foreach (var z in new[] { (7, "VC.Woche"), (30, "VC.Monat"), (90, "VC.Quartal"), (180, "VC.Halbjahr"), (360, "VC.Jahr"), (720, "VC.ZweiJahre") })
			{
				var rb = new RadioButton { Text = T[z.Item2], Left = x, Width = 90 };
				x += 92;
				Zyklus2.Controls.Add(rb);
				zyklus.add(rb, z.Item1);
			}
			IstWerte.matrix = new FullTableMatrix(0, new[] { typeof(DateTime), typeof(float), typeof(string) });
			Controls.AddRange(new Control[] { CTab, Zyklus2, bewertung, StrategischeKennzahl, messgroesse, SchwelleGelb, SchwelleRot, IstWerte, LineChartControl1, owner, parents });
		}

		/// <summary>Dimensions of the inventory (other than this one) that this one builds on.</summary>
		public string[] GetParents() => parents.CheckedItems.Cast<StrategieDimension>().Select(d => d.strategischekennzahl).ToArray();

		/// <summary>Offers the staff as owners and the inventory's other dimensions as parents.</summary>
		public void SetMitarbeiter(Mitarbeiter ma, StrategieDimension str, Strategieinventar si)
		{
			if (m_str != null && owner.Text != m_str.owner) m_str.owner = owner.Text;
			m_str = str;
			owner.Items.Clear();
			if (ma?.NameList != null) owner.Items.AddRange(ma.NameList);
			owner.Text = str.owner;
			parents.Items.Clear();
			foreach (var d in (si._groups_ ?? new StrategieGroupInventar[0]).SelectMany(g => g.dimensionen).Where(d => d != str && !string.IsNullOrEmpty(d.strategischekennzahl)))
				parents.Items.Add(d, str.HasParent(d.strategischekennzahl));
		}

		/// <summary>The thresholds can only be edited once a KPI is named.</summary>
		public void SetEditBox() => SchwelleGelb.Enabled = SchwelleRot.Enabled = StrategischeKennzahl.Text.Trim().Length > 0;
	}
}
