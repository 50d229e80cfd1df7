using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Elements.Table;
using norlebex.BankBranche;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Module pages that failed or were not joined, used as a user would.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>"Bankenrating" (beside "Branchenrating") takes the bank questions' answers (five options valued 1..5), which rate
		/// the bank in the overall rating: every answer "gut" (2) rates it 2; the first "schlecht" (5) and the others "mittel" (3)
		/// 3 + 2 * the first's weight (3 at the middle, 1 at the best, 5 at the worst).</summary>
		[Fact]
		public void Bankenrating_TheAnswersRateTheBank() => F.Run(GetType(), nameof(Bankenrating_));
		static void Bankenrating_()
		{
			NewDocument();
			var fragen = BankExtension.bankenfragenkatalog.fragen;
			foreach (var (first, others, rating) in new[] { (1, 1, 2.0), (4, 2, 3 + 2 * fragen[0].GewichtExtern) })
			{
				P.Select("Bankenrating");
				P.Ui(() => { var form = (WQCtrl.WQForm)Page(); foreach (var f in fragen) form.set_antwort(f.nr.ToString(), f == fragen[0] ? first : others); });
				P.Select("Report Bankenrating"); // leaving the page stores its answers
				Assert.Equal(rating, P.Ui(() => ((teldarel.rating.RatingCockpit.RatingCockpitResult)Doc["RatingCockpit"]).Banken.Rating), 5);
			}
		}

		/// <summary>A strategy dimension's "Überwachung": the table tools add rows to the readings (date, value, remark); a row with
		/// a remark and no value is kept without value; the readings show again.</summary>
		[Fact]
		public void Ueberwachung_TakesReadings() => F.Run(GetType(), nameof(Ueberwachung_));
		static void Ueberwachung_()
		{
			NewDocument();
			var page = SelectNode(n => n is norlebex.StraPos.RisikoUeberwachungNode);
			var (node, table) = P.Ui(() => (P.Program.CurrentNode, ProgramHost.All(page).OfType<HeadedTable>().Single()));
			Assert.Equal(new[] { "Datum", "Ist", "Bemerkung" }, P.Ui(() => Enumerable.Range(0, 3).Select(i => table.matrix.Column[i].name)));
			P.Ui(() =>
			{
				var tools = ProgramHost.All(page).OfType<TableTools>().Single();
				var click = typeof(ToolBar).GetMethod("OnButtonClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
				click.Invoke(tools, new object[] { new ToolBarButtonClickEventArgs(tools.AddLine) });
				click.Invoke(tools, new object[] { new ToolBarButtonClickEventArgs(tools.AddLine) });
				table.matrix[0, 0].Value = new DateTime(2025, 3, 1); table.matrix[0, 1].Value = 12.5f; table.matrix[0, 2].Value = "erste";
				table.matrix[1, 2].Value = "nur Anmerkung";
			});
			P.Select("Strategische Positionierung");
			var str = P.Ui(() => (norlebex.StraPos.StrategieDimension)node.GetType().GetField("str", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(node));
			Assert.Equal(new[] { 12.5f, float.NaN }, P.Ui(() => str.messwerte.Select(m => m.WertSg)));
			Assert.Equal(new[] { "erste", "nur Anmerkung" }, P.Ui(() => str.messwerte.Select(m => m.anmerkung)));
			P.Ui(() => { P.Window.TreeView1.SelectedNode = node; Application.DoEvents(); });
			Assert.Equal(12.5f, P.Ui(() => table.matrix[0, 1].Value));
			Assert.Equal(2, P.Ui(() => table.matrix.Rows));
		}

		/// <summary>The Impairment-Test shows the valuation's parameters and the document's currency as the unit.</summary>
		[Fact]
		public void Impairment_ShowsTheValuationsParameters() => F.Run(GetType(), nameof(ImpairmentParameters_));
		static void ImpairmentParameters_()
		{
			NewDocument();
			P.Ui(() =>
			{
				var uw = new norlebex.UWert.UWDocument(Doc);
				uw.Wachstum.WachstumsrateUmsatz1 = 0.04; uw.Wachstum.WachstumsrateUmsatz2 = 0.015; uw.Wachstum.LaengePhase1 = 3;
				uw.UWParameter.Nachfragewachstumsrate = 0.025; uw.UWParameter.fremdkapitalzins = 0.06; uw.UWParameter.eigenkapitalkosten = 0.09; uw.UWParameter.Steuersatz = 0.25;
			});
			P.Select("Impairment-Test");
			var names = new[] { "Wachstumsrate1", "Wachstumsrate2", "LaengePhase1", "Nachfragewachstum", "Fremdkapitalkosten", "Eigenkapitalkosten", "Steuersatz", "WachstumFix", "cur1", "cur2", "cur3" };
			Assert.Equal(new[] { "4,0 %", "1,5 %", "3", "2,5 %", "6,0 %", "9,0 %", "25,0 %", "ja", "€", "€", "€" }, P.Ui(() => names.Select(n => Box<Label>(n).Text)));
		}

		/// <summary>Unternehmenswert\Untersuchung's child "Bewertungsvarianten": its grid's columns are named in German.</summary>
		[Fact]
		public void Bewertungsvarianten_NamesItsColumns() => F.Run(GetType(), nameof(Bewertungsvarianten_));
		static void Bewertungsvarianten_()
		{
			NewDocument();
			P.Select("Bewertungsvarianten");
			Assert.Equal(new[] { "Unternehmenswert", "WACC-Art", "Risikomaß", "Ergebnisbezug", "Risikobezug", "blockweise", "Pensionskosten", "PD-Anpassung" },
				P.Ui(() => ProgramHost.All(Page()).OfType<DataGridView>().Single().Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText)));
		}

		/// <summary>"Bewertungsvarianten": a click on a column header before the run (nothing to sort yet) leaves the grid as it is.</summary>
		[Fact]
		public void Bewertungsvarianten_HeaderClickBeforeTheRun() => F.Run(GetType(), nameof(BewertungsvariantenHeaderClick_));
		static void BewertungsvariantenHeaderClick_()
		{
			NewDocument();
			P.Select("Bewertungsvarianten");
			P.Ui(() =>
			{
				var grid = ProgramHost.All(Page()).OfType<DataGridView>().Single();
				var source = grid.DataSource;
				typeof(DataGridView).GetMethod("OnColumnHeaderMouseClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
					.Invoke(grid, new object[] { new DataGridViewCellMouseEventArgs(0, -1, 0, 0, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)) });
				Assert.Same(source, grid.DataSource);
			});
		}
	}

	/// <summary>The second configuration's "Trendcharts" page takes the document's view settings (its charts are Mono's limit).</summary>
	[Collection("Program2")]
	public class ModulePageTests2
	{
		readonly ProgramFixture2 F;
		public ModulePageTests2(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		[Fact]
		public void Trendcharts_TakesTheDocumentsViewSettings() => F.Run(typeof(ModulePageTests2), nameof(Trendcharts_));
		static void Trendcharts_()
		{
			P.Rec.Reply = Evdavik.ConsoleResult.No;
			P.Command("FileNew"); // reports the WPF nodes Mono lacks (README)
			var errors = P.Rec.Errors.Count;
			P.Select("Trendcharts");
			Assert.All(P.Rec.Errors.Skip(errors), e => Assert.Contains("DataVisualization", e.Message)); // the charts: Mono has no MS Chart (README)
			Assert.Same(P.Ui(() => NavBase.Program.CurrentDocument["Evdavik.US"]), P.Ui(() => ((Evdavik.Aggr.Charts.TrendChartControl)P.Program.CurrentNode.control()).Settings));
		}
	}

	/// <summary>The third configuration's property editor ("Immobilien"): a shape's figures are entered on the property pane.</summary>
	[Collection("Program3")]
	public class ModulePageTests3
	{
		readonly ProgramFixture3 F;
		public ModulePageTests3(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		[Fact]
		public void Immobilien_AShapesFiguresAreEnteredOnThePropertyPane() => F.Run(typeof(ModulePageTests3), nameof(Immobilien_));
		static void Immobilien_()
		{
			TreeWalkTests.DocumentWithData(); // with a property: its purchase at 200,000 € for the building
			P.Select("Immobilien");
			var layer = P.Ui(() => ((norlebex.Immo.ImmoDoc)NavBase.Program.CurrentDocument["NORLEBEX.IMMO"]).Layers[0]);
			var buy = P.Ui(() => layer.NodeList.Cast<Evdavik.Graph.NodeObj>().First(n => n.Species.Name == "Buy"));
			P.Ui(() =>
			{
				layer.Select(buy, Evdavik.Graph.SelectMode.replace); // as a click on the shape selects it
				var pane = ProgramHost.All(P.Program.CurrentNode.control()).OfType<Evdavik.Graph.DefaultFormInput>().Single(c => c.Visible);
				Assert.Contains(ProgramHost.All(pane), c => c.Name == "LValueBuilding" && c.Text == "Kaufpreis Gebäude");
				var box = ProgramHost.All(pane).First(c => c.DataBindings.Cast<Binding>().Any(b => b.BindingMemberInfo.BindingField == "ValueBuilding"));
				var edit = ProgramHost.All(box).OfType<TextBox>().Single();
				Assert.Equal("200.000,00", edit.Text);
				edit.Text = "250.000";
				pane.ValidateChildren();
			});
			Assert.Equal(250000.0, P.Ui(() => buy["ValueBuilding"]));
		}
	}
}
