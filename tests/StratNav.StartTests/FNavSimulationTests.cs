using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using norlebex.Anlagespiegel;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The ninth configuration: the plain leasing contracts on "Anlageinventar" (001) and the financial navigator's run of the bundles (026 RFFrame).</summary>
	[Collection("Program9")]
	public class FNavSimulationTests
	{
		readonly ProgramFixture9 F;
		public FNavSimulationTests(ProgramFixture9 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;
		static LeasingInventar Leasing => Doc.Get(AnlageDoc.Leasinginventar);

		/// <summary>"Neues Leasing" on "Anlageinventar" adds a contract from the plan's start and opens its page; a rate of 1200 typed there
		/// is the first plan year's row of its payments and the page's report lists it ("abc" after it is refused and keeps it); its delete button takes it out again.</summary>
		[Fact]
		public void NewLeasing_IsEditedOnItsPageAndListedInTheReport() => F.Run(typeof(FNavSimulationTests), nameof(NewLeasing_));
		static void NewLeasing_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Select("Anlageinventar");
			var errors = P.Rec.Errors.Count;
			P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<Button>().Single(b => b.Text == "Neues Leasing").PerformClick());
			Assert.IsType<NormalLeasingNode>(P.Ui(() => P.Program.CurrentNode));
			var rows = P.Ui(() =>
			{
				var page = P.Program.CurrentNode.control();
				ProgramHost.All(page).First(c => c.Name == "Leasingrate").Text = "1200";
				var grid = (DataGrid)ProgramHost.All(page).First(c => c.Name == "DataGrid1");
				return ((System.Data.DataTable)grid.DataSource).Rows.Cast<System.Data.DataRow>().Select(r => (double)r["Leasingrate"]).ToArray();
			});
			Assert.InRange(rows[0], 1199, 1200); // the rate times the plan year's length in years (365 / 365.25)
			var l = P.Ui(() => Leasing.leasing.Single());
			Assert.Equal((1200.0, P.Ui(() => Doc.PlanJahresabschluesse()[0].startdate)), (l.LeasingRateProJahr, l.LeasingBeginn));
			P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).First(c => c.Name == "Leasingrate").Text = "abc");
			Assert.Equal(1200.0, P.Ui(() => l.LeasingRateProJahr));
			// the page's report lists it (RenderNL after the assets)
			P.Select("Anlageinventar");
			var report = P.Ui(() => (Evdavik.Render.Paragraph)typeof(FormKredite).GetField("m_rc", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(P.Program.CurrentNode.control()));
			Assert.Equal(new[] { "Leasing", "1.200" }, P.Ui(() => ((RenderNL)report[1]).table.rows.Single().cells.Where((c, i) => i != 1).Select(c => c.text).ToArray()));
			P.Select(@"Anlageinventar\Leasing");
			P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<Button>().Single(b => b.Name == "ButtonDelete").PerformClick());
			Assert.Empty(P.Ui(() => Leasing.leasing));
			Assert.Equal(0, P.Ui(() => P.Window.TreeView1.Nodes.Find("Leasing", true).Length));
			Assert.Equal(errors, P.Rec.Errors.Count);
		}

		/// <summary>Two leasing contracts (yearly rates 1000 and 3000 from the plan's start), one in each of the bundles "Mix 1" and "Mix 2":
		/// the run simulates the reference and one alternative a bundle, each with its contract's rate as leasing expense (a result requested
		/// as on the options page "Simulationsergebnisse"), which lowers its pre-tax result (5000 - 1000 in the reference).</summary>
		[Fact]
		public void Simulate_OneAlternativeABundle() => F.Run(typeof(FNavSimulationTests), nameof(Simulate_));
		static void Simulate_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() =>
			{
				foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() }) { ja["Umsatz"] = 5000; ja["Material"] = ja["Eigenkapital"] = ja["Liquiditaet"] = 1000; }
				var kr = norlebex.KreditSpiegel.KSSetup.CreateDispo(); // the overdraft the run's normalizer needs
				Doc.Get(norlebex.KreditSpiegel.KS.Kredite).AddKredit(kr);
				var start = Doc.PlanJahresabschluesse()[0].startdate;
				Leasing.leasing.Add(new NormalLeasing { bezeichnung = "Stapler", LeasingBeginn = start, LeasingRateProJahr = 1000, Mixe = Mix.Mix1 });
				Leasing.leasing.Add(new NormalLeasing { bezeichnung = "Kran", LeasingBeginn = start, LeasingRateProJahr = 3000, Mixe = Mix.Mix2 });
				Central.Instance.Settings().Get(Evdavik.Sim.QuantilManager.DefaultSettingsName).AddDefinition(new Evdavik.Sim.QuantilDefinition("sonstigerAufwandLeasing", true, false, false, false, false, false));
			});
			var run = StratNavCommandTests.SimulateCommand(100);
			Assert.Null(run.Error);
			var r = run.Ergebnisse.Result;
			// each alternative's first plan year: its bundle's rate times the year's length in years (365 / 365.25)
			var aufwand = Enumerable.Range(0, 3).Select(a => r["sonstigerAufwandLeasing", 0, a].mw).ToArray();
			Assert.Equal(0, aufwand[0]);
			Assert.InRange(aufwand[1], 999, 1000);
			Assert.Equal(3 * aufwand[1], aufwand[2], 6);
			Assert.Null(r["sonstigerAufwandLeasing", 0, 3]);
			for (int a = 0; a < 3; a++) Assert.Equal(4000 - aufwand[a], r["ErgebnisVorSteuer", 0, a].mw, 6);
		}

		/// <summary>After the run "3D-Histogramm" offers the reference and each bundle's alternative, named as the run makes them
		/// (not as the real-estate run names its alternatives).</summary>
		[Fact]
		public void Simulate_TheResultPageOffersEachBundle() => F.Run(typeof(FNavSimulationTests), nameof(ResultPage_));
		static void ResultPage_()
		{
			Simulate_();
			P.Select("3D-Histogramm");
			var box = P.Ui(() => (ComboBox)P.Program.CurrentNode.control().GetType().GetField("BoxAlternative1", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(P.Program.CurrentNode.control()));
			Assert.Equal(new[] { "Basis", "Alternative 1", "Alternative 2" }, P.Ui(() => box.Items.Cast<string>().ToArray()));
		}
	}
}
