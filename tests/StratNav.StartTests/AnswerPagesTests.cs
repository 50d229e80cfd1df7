using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The pages that take the answers of the survey, the real-estate checklist and the Erfolgspotentiale.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>The statement of type T on the current page, its table built as for printing.</summary>
		static T Rendered<T>() where T : Evdavik.Render.TableRenderInfo
		{
			var r = PageStatements().OfType<T>().Single();
			using (var g = Graphics.FromImage(new Bitmap(10, 10))) r.RenderTable(new Evdavik.Render.RenderLayoutArgs(g, 800, 1000, printing: true));
			return r;
		}

		/// <summary>Kundennähe "gut" (3) in Markt and Verkehrsanbindung "schlecht" (1) in Infrastruktur: the folders' equal shares give 2, "mittel".</summary>
		[Fact]
		public void Survey_TwoAnswersGiveTheScoreOfTheReport() => F.Run(typeof(StratNavCommandTests), nameof(Survey_));
		static void Survey_()
		{
			NewDocument();
			P.Select("Standortanalyse");
			P.Ui(() =>
			{
				var grid = ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().Single();
				var click = typeof(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic | BindingFlags.Instance);
				foreach (var (id, choice) in new[] { ("Kundennaehe", "X2"), ("Verkehr", "X0") })
					click.Invoke(grid, new object[] { new DataGridViewCellEventArgs(grid.Columns[choice].Index, grid.Rows.Cast<DataGridViewRow>().Single(r => id.Equals(r.Cells["qid"].Value)).Index) });
			});
			Assert.Contains("Gesamt 2 mittel", Regex.Replace(PageText("Survey Auswertung"), @"\s+", " "));
		}

		/// <summary>"hoch" (3) picked in Kundennähe's "Bedeutung" is stored and shows again; the report weighs by it: Markt (Kundennähe "gut" 3
		/// weighed 3, Kaufkraft "schlecht" 1 weighed 1) 2.5, Infrastruktur (Verkehr "mittel") 2 give 2.25.</summary>
		[Fact]
		public void Survey_ASignificancePickedIsStoredAndWeighsInTheReport() => F.Run(typeof(StratNavCommandTests), nameof(Significance_));
		static void Significance_()
		{
			NewDocument();
			P.Select("Standortanalyse");
			DataGridView grid = null;
			DataGridViewCell Cell(string id, string column) => grid.Rows.Cast<DataGridViewRow>().Single(r => id.Equals(r.Cells["qid"].Value)).Cells[column];
			P.Ui(() =>
			{
				grid = ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().Single();
				var click = typeof(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic | BindingFlags.Instance);
				foreach (var (id, choice) in new[] { ("Kundennaehe", "X2"), ("Kaufkraft", "X0"), ("Verkehr", "X1") })
					click.Invoke(grid, new object[] { new DataGridViewCellEventArgs(grid.Columns[choice].Index, Cell(id, choice).RowIndex) });
				grid.CurrentCell = Cell("Kundennaehe", "significance");
				Assert.True(grid.BeginEdit(true));
				((ComboBox)grid.EditingControl).SelectedIndex = 2;
				Assert.True(grid.EndEdit());
			});
			Assert.Equal(3, P.Ui(() => ((Evdavik.Survey.SurveyResults)Doc["NORLEBEX.Survey"]).objects.Single().answers.answers["Kundennaehe"].significance));
			Assert.Matches("Gesamt 2[,.]3 mittel", Regex.Replace(PageText("Survey Auswertung"), @"\s+", " "));
			P.Select("Standortanalyse");
			Assert.Equal("hoch", P.Ui(() => Cell("Kundennaehe", "significance").FormattedValue));
		}

		/// <summary>Kundennähe's "Bedeutung" changed from "hoch" to "mittel", and "gering" picked for Kaufkraft, answered before the page was
		/// selected again (its cell then holds 0), are stored (under Mono the cell parsed the label as a number and refused it).</summary>
		[Fact]
		public void Survey_ASignificanceChangedOrPickedAfterReopeningIsStored() => F.Run(typeof(StratNavCommandTests), nameof(SignificanceAgain_));
		static void SignificanceAgain_()
		{
			NewDocument();
			DataGridView grid = null;
			DataGridViewCell Cell(string id, string column) => grid.Rows.Cast<DataGridViewRow>().Single(r => id.Equals(r.Cells["qid"].Value)).Cells[column];
			void Pick(string id, int index) => P.Ui(() =>
			{
				grid = ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().Single();
				grid.CurrentCell = Cell(id, "significance");
				Assert.True(grid.BeginEdit(true));
				((ComboBox)grid.EditingControl).SelectedIndex = index;
				grid.EndEdit();
			});
			P.Select("Standortanalyse");
			P.Ui(() =>
			{
				grid = ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().Single();
				var click = typeof(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic | BindingFlags.Instance);
				foreach (var (id, choice) in new[] { ("Kundennaehe", "X2"), ("Kaufkraft", "X0") })
					click.Invoke(grid, new object[] { new DataGridViewCellEventArgs(grid.Columns[choice].Index, Cell(id, choice).RowIndex) });
			});
			Pick("Kundennaehe", 2);
			Pick("Kundennaehe", 1);
			P.Select("Survey Auswertung");
			P.Select("Standortanalyse");
			Pick("Kaufkraft", 0);
			var answers = P.Ui(() => ((Evdavik.Survey.SurveyResults)Doc["NORLEBEX.Survey"]).objects.Single().answers.answers);
			Assert.Equal((2.0, 1.0), (answers["Kundennaehe"].significance, answers["Kaufkraft"].significance));
		}

		/// <summary>"Bedeutung" changed with the keyboard: Kundennähe "hoch" and Kaufkraft "gering" picked by their letters, then Up on
		/// Kundennähe's stores "mittel", the item above its own (the editor stood where the last edit left its list: Up from "gering" kept "gering");
		/// Verkehr's, which has none, opens on none.</summary>
		[Fact]
		public void Survey_ASignificanceChangedWithTheKeyboardStartsFromTheCellsOwn() => F.Run(typeof(StratNavCommandTests), nameof(SignificanceKeys_));
		static void SignificanceKeys_()
		{
			NewDocument();
			P.Select("Standortanalyse");
			DataGridView grid = null;
			void Edit(string id, params object[] keys) => P.Ui(() =>
			{
				grid = ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().Single();
				grid.CurrentCell = grid.Rows.Cast<DataGridViewRow>().Single(r => id.Equals(r.Cells["qid"].Value)).Cells["significance"];
				grid.Focus();
				ProgramHost.TypeKeys(new object[] { System.Windows.Forms.Keys.F2 }.Concat(keys).ToArray());
			});
			Edit("Kundennaehe", "h", System.Windows.Forms.Keys.Return);
			Edit("Kaufkraft", "g", System.Windows.Forms.Keys.Return);
			Edit("Kundennaehe", System.Windows.Forms.Keys.Up);
			var answers = P.Ui(() => ((Evdavik.Survey.SurveyResults)Doc["NORLEBEX.Survey"]).objects.Single().answers.answers);
			Assert.Equal((2.0, 1.0), (answers["Kundennaehe"].significance, answers["Kaufkraft"].significance));
			Edit("Verkehr");
			Assert.Equal("", P.Ui(() => grid.EditingControl.Text));
		}

		/// <summary>Lage: Makrolage "riskant" (2), Mikrolage "vielversprechend" (6): REPCLIMMO's sum is their mean 4, the histogram has a half at 2 and at 6.</summary>
		[Fact]
		public void CLImmo_TwoAnswersShowInTheReportAndTheHistogram() => F.Run(typeof(StratNavCommandTests), nameof(CLImmo_));
		static void CLImmo_()
		{
			NewDocument();
			P.Select("Checkliste Immobilienrisiken");
			P.Ui(() => { P.Window.TreeView1.SelectedNode = P.Window.TreeView1.SelectedNode.Nodes[0]; Application.DoEvents(); }); // Lage
			P.Ui(() => { foreach (var box in ProgramHost.All(P.Program.CurrentNode.control()).OfType<ComboBox>()) box.SelectedIndex = "LA1".Equals(box.Tag) ? 2 : 6; });
			P.Select("Immobilienrisiken");
			var summe = P.Ui(() => Rendered<norlebex.CLImmo.RenderCUR>().table.rows.Single(r => r.cells[0].text == "Summe").cells[1]);
			Assert.Equal(4f, summe.GetType().GetField("m_value", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(summe));
			P.Select("CLImmo-Histogramm");
			var bars = P.Ui(() => PageStatements().OfType<Evdavik.Aggr.Charts.RenderVerteilung>().Single().chart[0].points);
			Assert.Equal(new[] { (2.0, 0.5), (6.0, 0.5) }, bars.Select(b => ((double)b.xvalue, b.yvalue)));
		}

		/// <summary>On the perspective page "Markt", a click on the second mark of Effizienz's graph picks "mittel", checked in the Übersicht print.</summary>
		[Fact]
		public void Erfolgspotentiale_AnAnswerPickedOnAPerspectivePageIsCheckedInTheOverview() => F.Run(typeof(StratNavCommandTests), nameof(Erfolgspotentiale_));
		static void Erfolgspotentiale_()
		{
			NewDocument();
			P.Select(@"Erfolgspotentiale Übersicht\Markt");
			P.Ui(() =>
			{
				var chart = ProgramHost.All(P.Program.CurrentNode.control()).OfType<norlebex.EP.EPNodeEdit.EPChartControl>().Single();
				var row = chart.Chart.rows.FindIndex(r => r.cells[0].text == "Effizienz");
				var cell = chart.Chart.CellRect(1, row);
				float mark;
				using (var g = chart.CreateGraphics()) mark = g.MeasureString(chart.Chart.rows[row].cells[1].text, chart.Chart.rows[row].cells[1].font()).Width / 5;
				var at = new Point(chart.Chart.cellpadding + cell.X + chart.Chart.rows[row].cells[1].LeftPadding + (int)(1.5 * mark), chart.Chart.cellpadding + cell.Y + cell.Height / 2);
				typeof(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(chart, new object[] { new MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0) });
			});
			P.Select("Erfolgspotentiale Übersicht");
			var rows = P.Ui(() => Rendered<norlebex.EP.ErfolgspotentialeComplete>().table.rows);
			var effizienz = rows.FindIndex(r => r.cells[1].text == "Effizienz");
			Assert.Equal(new[] { "mittel" }, rows.Skip(effizienz).Take(6).Where(r => r.cells[0] is norlebex.Risiken.CheckedCell).Select(r => r.cells[1].text));
		}
	}
}
