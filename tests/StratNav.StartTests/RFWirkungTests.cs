using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	public partial class StratNavCommandTests
	{
		/// <summary>"Risikofaktoren-Wirkung" edits the selected arrow's elasticity on the diagram's "Tools" page. An arrow from
		/// USD (a random walk, sigma 10 %) to the fluctuation "Umsatz" leaves the simulated Umsatz fixed with its drawn elasticity 0 and spreads it with 1.</summary>
		[Fact]
		public void RFWirkung_AnArrowsElasticityMovesItsTargetInARun() => F.Run(typeof(StratNavCommandTests), nameof(RFWirkung_));
		static void RFWirkung_()
		{
			DocumentWithTwoRisks(true);
			var elast = new norlebex.Jitter.RFElast { Risikofaktor = "USD" }; // as drawing the arrow makes it
			P.Ui(() =>
			{
				var fi = Doc.Get(norlebex.Risikofaktor.RF.RFI);
				var usd = fi.CurrentSzenario["USD"];
				usd.Chain.Validate(usd.Parameter);
				usd.Parameter["sigma"] = 0.1;
				usd.Parameter["Y", -1, Evdavik.TimeSeries.ParamType.Double] = 1.0; // its start value, the plan assumption
				fi.Wirkungen = new BindingList<norlebex.Jitter.RFWirkung> { new norlebex.Jitter.RFWirkung { Target = Evdavik.Properties.StringID<norlebex.Jitter.Fluct>.Create("Umsatz") } };
				fi.Wirkungen[0].Elasticities.Add(elast);
			});
			P.Select("Risikofaktoren-Wirkung");
			Assert.Equal(0, SimulateCommand(400).Ergebnisse.Result["Umsatz", 0, 0].mabw, 6);
			P.Ui(() =>
			{
				var page = ProgramHost.All(P.Program.CurrentNode.control()).OfType<Telerik.WinControls.RadDiagramUILibrary.UI.MyPageViewPage>().Single();
				page.Graph.SelectedItem = page.Graph.Connections.Single(); // a click on the arrow
				ProgramHost.All(page).OfType<Evdavik.BaseCtrl.DoubleBox>().Single().Text = "1";
				P.Window.ValidateChildren();
			});
			Assert.Equal(1, elast.Param);
			// Umsatz 5500 times USD over its plan assumption 1: the mean stays, the spread is USD's (400 loops, a standard error of about 15)
			var umsatz = SimulateCommand(400).Ergebnisse.Result["Umsatz", 0, 0];
			Assert.InRange(umsatz.mw, 5400, 5600);
			Assert.InRange(umsatz.mabw, 100, 1000);
		}
	
		/// <summary>"Anwenderdefinierte Risikofaktoren" edits the selected factor's formula below its grid; a factor F = 2 · Zinssatz
		/// (the rate a random walk, sigma 10 %, from 3 %) draws twice the rate's values.</summary>
		[Fact]
		public void RFFormula_AFormulaFactorFollowsItsSource() => F.Run(typeof(StratNavCommandTests), nameof(RFFormula_));
		static void RFFormula_()
		{
			NewDocument();
			var fi = P.Ui(() => Doc.Get(norlebex.Risikofaktor.RF.RFI));
			P.Ui(() =>
			{
				var zins = fi.CurrentSzenario["Zins"];
				zins.Chain.Validate(zins.Parameter);
				zins.Parameter["sigma"] = 0.1;
				zins.Parameter["Y", -1, Evdavik.TimeSeries.ParamType.Double] = 0.03;
				Doc.RFUserdefined().udfaktoren.Add(new Evdavik.TimeSeries.RFDef { ID = "F", label = "Formel" }); // a new row of the page's grid
			});
			P.Select("Anwenderdefinierte Risikofaktoren");
			P.Ui(() =>
			{
				var page = P.Program.CurrentNode.control();
				var grid = ProgramHost.All(page).OfType<DataGridView>().First();
				grid.CurrentCell = grid.Rows[0].Cells[0];
				var editor = ProgramHost.All(page).OfType<Evdavik.Risikofaktor.FormRFFormula>().Single();
				ProgramHost.All(editor).OfType<TextBox>().Single().Text = "2*Zinssatz";
				ProgramHost.All(editor).OfType<Button>().Single(b => b.Text == "Test").PerformClick();
			});
			// the factors' expected values of the plan years (the overview's figures), drawn together: F's are twice the rate's
			var ew = P.Ui(() => new[] { "F", "Zins" }.Select(id => Enumerable.Range(0, 3).Select(y => fi.CurrentSzenario[id].Erwartungswert(y)).ToArray()).ToArray());
			Assert.InRange(ew[1][2], 0.02, 0.04); // 3 % and its noise (10000 loops: a standard error under 0.002)
			for (int y = 0; y < 3; y++) Assert.Equal(2 * ew[1][y], ew[0][y], 9);
		}

		/// <summary>A document with the formula factor F = 2 · Zinssatz and an arrow from F saves (the formula's target Z, a non-public
		/// parameter, is not written) and opens with F's formula, the rate's start value (F's values twice the rate's) and the arrow.</summary>
		[Fact]
		public void RFFormula_ADocumentWithAFormulaFactorIsSavedAndOpened() => F.Run(typeof(StratNavCommandTests), nameof(RFFormulaSave_));
		static void RFFormulaSave_()
		{
			RFFormula_();
			var file = Path.Combine(NewDir(), "f.riko");
			string Formula() => P.Ui(() => (string)Doc.Get(norlebex.Risikofaktor.RF.RFI).CurrentSzenario["F"].Parameter["Formula", Evdavik.TimeSeries.ParamType.String]);
			var formula = Formula();
			P.Ui(() =>
			{
				var w = new norlebex.Jitter.RFWirkung { Target = Evdavik.Properties.StringID<norlebex.Jitter.Fluct>.Create("Umsatz") };
				w.Elasticities.Add(new norlebex.Jitter.RFElast { Risikofaktor = "F" });
				Doc.Get(norlebex.Risikofaktor.RF.RFI).Wirkungen = new BindingList<norlebex.Jitter.RFWirkung> { w };
				Current.CurrentFileInfo = new FileInfo(file);
			});
			Assert.Empty(P.Command("FileSave"));
			NewDocument();
			P.Answer(ProgramHost.FileDialog(file));
			Assert.Empty(P.Command("FileOpen"));
			var fi = P.Ui(() => Doc.Get(norlebex.Risikofaktor.RF.RFI));
			Assert.Equal("F", P.Ui(() => fi.Wirkungen.Single().Elasticities.Single().Risikofaktor));
			Assert.Equal(formula, Formula());
			var ew = P.Ui(() => new[] { "F", "Zins" }.Select(id => fi.CurrentSzenario[id].Erwartungswert(2)).ToArray());
			Assert.InRange(ew[1], 0.02, 0.04);
			Assert.Equal(2 * ew[1], ew[0], 9);
		}

		/// <summary>Task 53b: an ID typed into the new row of "Anwenderdefinierte Risikofaktoren" and left (Tab) adds that factor (Mono's grid threw);
		/// leaving the page keeps it alone.</summary>
		[Fact]
		public void RFUserDefined_AnIDTypedIntoTheNewRowAddsAFactor() => F.Run(typeof(StratNavCommandTests), nameof(RFUserDefinedNewRow_));
		static void RFUserDefinedNewRow_()
		{
			NewDocument();
			P.Select("Anwenderdefinierte Risikofaktoren");
			P.Ui(() =>
			{
				var grid = ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().First();
				grid.CurrentCell = grid.Rows[grid.NewRowIndex].Cells[0];
				grid.BeginEdit(true);
				grid.EditingControl.Text = "F";
				grid.CurrentCell = grid.Rows[0].Cells[1]; // Tab
			});
			P.Select("Risikofaktoren-Wirkung");
			Assert.Equal(new[] { "F" }, P.Ui(() => Doc.RFUserdefined().udfaktoren.Select(d => d.ID).ToArray()));
		}

		/// <summary>Task 53b: "Risikofaktoren-Wirkung" of a new document lists its factors before "Risikofaktoren-Definition" has been shown.</summary>
		[Fact]
		public void RFWirkung_ListsTheFactorsOfANewDocument() => F.Run(typeof(StratNavCommandTests), nameof(RFWirkungFactors_));
		static void RFWirkungFactors_()
		{
			NewDocument();
			P.Select("Risikofaktoren-Wirkung");
			Assert.NotEqual(0, P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<Telerik.WinControls.UI.RadListControl>().Single(l => l.Name == "listRF").Items.Count));
		}

		/// <summary>Task 53c: the interest rate's sigma and start value typed into "Risikofaktoren-Definition"'s parameter grids (sigma ended with Return in
		/// its grid's only row: Mono's grid threw and showing the factor again dropped it) are its parameters; a random walk from 5 expects 5.</summary>
		[Fact]
		public void RFDefinition_TypedParametersSetTheFactor() => F.Run(typeof(StratNavCommandTests), nameof(RFDefinition_));
		static void RFDefinition_()
		{
			NewDocument();
			P.Select("Risikofaktoren-Definition");
			P.Ui(() =>
			{
				var grids = ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().ToList();
				grids[0].CurrentCell = grids[0].Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "Zins").Cells[0];
				foreach (var (g, value) in new[] { (grids.Single(x => x.Columns.Contains("Y-1")), "5"), (grids.Single(x => x.Columns.Contains("Wert")), "1") })
				{
					g.CurrentCell = g[0, 0];
					g.BeginEdit(true);
					g.EditingControl.Text = value;
					if (g.RowCount > 1) g.CurrentCell = g[1, 0]; // the start value: leaving the cell
					else
					{
						var m = Message.Create(g.EditingControl.Handle, 0x100, (System.IntPtr)System.Windows.Forms.Keys.Return, System.IntPtr.Zero); // sigma: Return (WM_KEYDOWN)
						g.EditingControl.PreProcessMessage(ref m);
					}
				}
				grids[0].CurrentCell = grids[0][0, 1]; // another factor and back
				grids[0].CurrentCell = grids[0][0, 0];
			});
			var zins = P.Ui(() => Doc.Get(norlebex.Risikofaktor.RF.RFI).CurrentSzenario["Zins"]);
			Assert.Equal(new[] { 1.0, 5.0 }, P.Ui(() => new[] { zins.Parameter["sigma"], (double)zins.Parameter["Y", -1, Evdavik.TimeSeries.ParamType.Double] }));
			Assert.InRange(P.Ui(() => zins.Erwartungswert(2)), 4.9, 5.1); // sigma 1 over three years: a standard error under 0.02
		}
	}
}
