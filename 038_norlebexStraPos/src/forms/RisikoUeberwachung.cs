/*
 * Builds the monitoring page of one strategy dimension with controls at fixed pixel positions. The
 * page holds review-cycle radio buttons, text boxes for rating, KPI, measure and thresholds, a
 * readings table edited through table tools, a chart, an owner list and a checked list of the
 * other dimensions. The tool buttons edit the readings matrix in place. SetMitarbeiter switches
 * the page to another dimension and first writes the edited owner back to the one shown before, so
 * it has to be called on every change of dimension.
 */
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
		public readonly Panel Zyklus2 = new Panel { Left = 264, Top = 40, Width = 560, Height = 24 };
		public readonly RadioCollection<int> zyklus = new RadioCollection<int>();
		public readonly TextBox bewertung = Box(72), StrategischeKennzahl = Box(100), messgroesse = Box(128), SchwelleGelb = Box(156, 80), SchwelleRot = Box(184, 80);
		public readonly HeadedTable IstWerte = new HeadedTable { Left = 48, Top = 216, Width = 328, Height = 160 };
		readonly TableTools tools = new TableTools { Dock = DockStyle.None, Left = 16, Top = 216, Size = new System.Drawing.Size(29, 160) };
		public readonly Evdavik.Elements.Chart.BaseChartControl LineChartControl1 = new Evdavik.Elements.Chart.BaseChartControl { Left = 384, Top = 216, Width = 300, Height = 160 };
		readonly ComboBox owner = new ComboBox { Left = 16, Top = 404, Width = 200 };
		readonly CheckedListBox parents = new CheckedListBox { Left = 264, Top = 404, Width = 420, Height = 80, CheckOnClick = true };
		StrategieDimension m_str;

		static TextBox Box(int top, int width = 420) => new TextBox { Left = 264, Top = top, Width = width };
		static Label Caption(string text, int left, int top) => new Label { Text = text, Left = left, Top = top + 3, Width = 240 };

		public RisikoUeberwachung(string[] tabitems, int cursel)
		{
			var T = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
			CTab = new ColoredTabControl(tabitems, cursel) { Left = 16, Top = 4 };
			int x = 0;
			// Each cycle pairs its length in days with a label key, and zyklus maps the chosen
			// button back to that number, e.g. "VC.Quartal" gives 90. Buttons are 90 wide and
			// placed 92 apart, so the sixth starts at 460 inside Zyklus2.
			foreach (var z in new[] { (7, "VC.Woche"), (30, "VC.Monat"), (90, "VC.Quartal"), (180, "VC.Halbjahr"), (360, "VC.Jahr"), (720, "VC.ZweiJahre") })
			{
				var rb = new RadioButton { Text = T[z.Item2], Left = x, Width = 90 };
				x += 92;
				Zyklus2.Controls.Add(rb);
				zyklus.add(rb, z.Item1);
			}
			// The readings matrix starts with zero rows and three columns: date, float value and
			// text remark.
			var m = new FullTableMatrix(0, new[] { typeof(DateTime), typeof(float), typeof(string) });
			m.Column[0].name = T["VC.Datum"];
			m.Column[0].width = 80f;
			m.Column[1].name = T["SPos.Ist"];
			m.Column[1].width = 70f;
			m.Column[2].name = T["VC.Bemerkung"];
			m.Column[2].width = 170f;
			IstWerte.matrix = m;
			tools.ButtonClick += OnTools;
			Controls.AddRange(new Control[] { CTab, Zyklus2, bewertung, StrategischeKennzahl, messgroesse, SchwelleGelb, SchwelleRot, tools, IstWerte, LineChartControl1, owner, parents });
			// Caption adds 3 to the top so each label lines up with the box at that top; the owner
			// and cause captions sit at 384, above the controls at 404.
			foreach (var (key, left, top) in new[] { ("VC.UeberwachungsuBewertungszyklus", 16, 40), ("VC.VerantwortlichBewertung", 16, 72), ("VC.StrategischeKennzahl", 16, 100),
				("VC.BeschreibungMessgrößeErmittlungsverfahren", 16, 128), ("SPos.SchwelleGelb", 16, 156), ("SPos.SchwelleRot", 16, 184), ("SPos.Verantwortlicher", 16, 384), ("VC.Ursachen", 264, 384) })
				Controls.Add(Caption(T[key], left, top));
		}

		/// <summary>The table tools add, insert, delete and move the rows of the readings.</summary>
		void OnTools(object sender, ToolBarButtonClickEventArgs e)
		{
			var m = (FullTableMatrix)IstWerte.matrix;
			// A negative focus row means no row is focused, so every case except AddLine does
			// nothing then.
			int y = IstWerte.table.CellFocus.Y;
			switch ((string)e.Button.Tag)
			{
				case "AddLine": m.InsertLine(m.Rows); break;
				case "InsertBefore": if (y >= 0) m.InsertLine(y); break;
				case "InsertAfter": if (y >= 0) m.InsertLine(y + 1); break;
				case "DeleteLine": if (y >= 0) m.DeleteLine(y); break;
				case "MoveUp": if (y > 0) m.SwapLineData(y, y - 1); break;
				// The bound check skips the last row, e.g. with 3 rows MoveDown works only for y 0
				// or 1.
				case "MoveDown": if (y >= 0 && y < m.Rows - 1) m.SwapLineData(y, y + 1); break;
			}
			IstWerte.matrix = m;
		}

		/// <summary>Dimensions of the inventory (other than this one) that this one builds on.</summary>
		public string[] GetParents() => parents.CheckedItems.Cast<StrategieDimension>().Select(d => d.strategischekennzahl).ToArray();

		/// <summary>Offers the staff as owners and the inventory's other dimensions as parents.</summary>
		public void SetMitarbeiter(Mitarbeiter ma, StrategieDimension str, Strategieinventar si)
		{
			// The owner combo is shared by all dimensions, so the typed owner of the previous
			// dimension is saved before m_str changes; on the first call m_str is null and nothing
			// is written.
			if (m_str != null && owner.Text != m_str.owner) m_str.owner = owner.Text;
			m_str = str;
			owner.Items.Clear();
			if (ma?.NameList != null) owner.Items.AddRange(ma.NameList);
			owner.Text = str.owner;
			parents.Items.Clear();
			// Only dimensions with a KPI are offered, since GetParents reports each checked one by
			// its KPI text, and a box is checked when str already names that KPI as a parent.
			foreach (var d in (si._groups_ ?? new StrategieGroupInventar[0]).SelectMany(g => g.dimensionen).Where(d => d != str && !string.IsNullOrEmpty(d.strategischekennzahl)))
				parents.Items.Add(d, str.HasParent(d.strategischekennzahl));
		}

		/// <summary>The thresholds can only be edited once a KPI is named.</summary>
		public void SetEditBox() => SchwelleGelb.Enabled = SchwelleRot.Enabled = StrategischeKennzahl.Text.Trim().Length > 0;
	}
}
