using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The project rating that follows the survey (032 ReportGesamtrating), in the seventh configuration.</summary>
	[Collection("Program7")]
	public class ProjectRatingTests
	{
		readonly ProgramFixture7 F;
		public ProjectRatingTests(ProgramFixture7 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>After a run (financial rating from the means 5, risks 1): every question "gut" gives the qualitative rating 1, the future
		/// potential (1 + 5)/2 = 3, matrix 0's cell (3, 1) 2, rated A (PoD 0.0055); every question "schlecht" 5, 5, cell (5, 1) 3, rated B (0.025).</summary>
		[Fact]
		public void TheRatingFollowsTheSurveysAnswers() => F.Run(typeof(ProjectRatingTests), nameof(Rating_));
		static void Rating_()
		{
			TreeWalkTests.DocumentWithData();
			Assert.Null(StratNavCommandTests.SimulateCommand(400).Error);
			foreach (var (choice, expected) in new[] { ("X2", "Qualitative Rating 1 Finanzrating (aus MW) 5 Zukunftspotential 3 "), ("X0", "Qualitative Rating 5 Finanzrating (aus MW) 5 Zukunftspotential 5 ") })
			{
				P.Select("Standortanalyse");
				P.Ui(() =>
				{
					var grid = ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().Single();
					var click = typeof(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic | BindingFlags.Instance);
					foreach (var row in grid.Rows.Cast<DataGridViewRow>().Where(r => new[] { "Kundennaehe", "Kaufkraft", "Verkehr", "Personal" }.Contains(r.Cells["qid"].Value)))
						click.Invoke(grid, new object[] { new DataGridViewCellEventArgs(grid.Columns[choice].Index, row.Index) });
				});
				var text = Regex.Replace(StratNavCommandTests.PageText("Gesamtrating Projekt").Replace("&nbsp;", " "), @"\s+", " ");
				Assert.Contains(expected, text);
				Assert.Contains("Gesamtrating " + (choice == "X2" ? "A" : "B") + " Standard", text);
			}
		}

		/// <summary>Extras, Einstellungen, "Gesamtrating": the report's parts weighed 10 % (Qualitative Rating) and 90 % (Finanzrating (aus MW))
		/// on OK; every question "gut" (1) and the financial rating 5 give the future potential 0.1 · 1 + 0.9 · 5 = 4.6, matrix 0's cell (5, 1) 3,
		/// rated B (with the weights 50/50: 3, A).</summary>
		[Fact]
		public void TheOptionsPageWeighsTheReportsParts() => F.Run(typeof(ProjectRatingTests), nameof(Weights_));
		static void Weights_()
		{
			TreeWalkTests.DocumentWithData();
			Assert.Null(StratNavCommandTests.SimulateCommand(400).Error);
			P.Select("Standortanalyse");
			P.Ui(() =>
			{
				var grid = ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().Single();
				var click = typeof(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic | BindingFlags.Instance);
				foreach (var row in grid.Rows.Cast<DataGridViewRow>().Where(r => new[] { "Kundennaehe", "Kaufkraft", "Verkehr", "Personal" }.Contains(r.Cells["qid"].Value)))
					click.Invoke(grid, new object[] { new DataGridViewCellEventArgs(grid.Columns["X2"].Index, row.Index) });
			});
			P.Answer(f =>
			{
				var table = ProgramHost.All(StratNavCommandTests.Tab(f, "Gesamtrating")).OfType<TableLayoutPanel>().Single();
				foreach (var (part, weight) in new[] { ("Qualitative Rating", 10), ("Finanzrating (aus MW)", 90) })
					foreach (var label in table.Controls.OfType<Label>().Where(l => l.Text == part))
						((NumericUpDown)table.GetControlFromPosition(2, table.GetRow(label))).Value = weight; // Extern
				return ProgramHost.Press(f, "OK");
			});
			Assert.Empty(P.Command("EditOptions"));
			var text = Regex.Replace(StratNavCommandTests.PageText("Gesamtrating Projekt").Replace("&nbsp;", " "), @"\s+", " ");
			Assert.Matches("Qualitative Rating 1 Finanzrating \\(aus MW\\) 5 Zukunftspotential 4[,.]6 ", text);
			Assert.Contains("Gesamtrating B Standard", text);
		}
	}
}
