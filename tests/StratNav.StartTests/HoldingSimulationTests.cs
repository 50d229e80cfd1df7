using System.Linq;
using Evdavik;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The holding's consolidated run ("Konzern-Simulation", 042 HoldingFrame) of the eighth configuration.</summary>
	[Collection("Program8")]
	public class HoldingSimulationTests
	{
		readonly ProgramFixture8 F;
		public HoldingSimulationTests(ProgramFixture8 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>Two saved subsidiaries (turnover 5000 and 9000, material 1000) taken on "Tochterunternehmen", the second at multiplier 0.5:
		/// each year of the run's last alternative, the group, has the pre-tax result of the first plus half that of the second, and its
		/// annual surplus is that less the tax at the group's own plan rate (25 % typed on its Plan-GuV; a sum of the subsidiaries' rates taxed it at 0 and 45 %).</summary>
		[Fact]
		public void Simulate_TheGroupIsTheWeightedSumOfItsSubsidiaries() => F.Run(typeof(HoldingSimulationTests), nameof(Simulate_));
		static void Simulate_()
		{
			P.Rec.Reply = ConsoleResult.No;
			var files = new[] { 5000, 9000 }.Select(umsatz =>
			{
				Assert.Empty(P.Command("FileNew"));
				P.Ui(() => { foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() }) { ja["Umsatz"] = umsatz; ja["Material"] = ja["Eigenkapital"] = ja["Liquiditaet"] = 1000; } });
				return HoldingCommandTests.SaveAs();
			}).ToList();
			Assert.Empty(P.Command("FileNew"));
			P.Select("Plan-GuV"); // the group's rate is typed beside its plan year's tax
			PlanYearInputTests.TypeRate("25");
			P.Ui(() => { var hd = (norlebex.Holding.HoldingData)Doc["VC.Holding"]; hd.affiliates.AddNew().Filename = files[0]; var b = hd.affiliates.AddNew(); b.Filename = files[1]; b.Multiplier = 0.5; });
			var results = P.Ui(() => Central.Instance.Settings().Get(Evdavik.Sim.QuantilManager.DefaultSettingsName));
			P.Ui(() => results.AddDefinition(new Evdavik.Sim.QuantilDefinition("Jahresueberschuss", true, false, false, false, false, false)));
			var run = StratNavCommandTests.SimulateCommand(100);
			P.Ui(() => results.List.Remove(results["Jahresueberschuss"]));
			Assert.Null(run.Error);
			var r = run.Ergebnisse.Result;
			Assert.Equal(4000 + 0.5 * 8000, r["ErgebnisVorSteuer", 0, 2].mw, 6);
			for (int year = 0; year < 3; year++)
			{
				Assert.Equal(r["ErgebnisVorSteuer", year, 0].mw + 0.5 * r["ErgebnisVorSteuer", year, 1].mw, r["ErgebnisVorSteuer", year, 2].mw, 6);
				Assert.Equal(r["ErgebnisVorSteuer", year, 2].mw * (1 - 0.25), r["Jahresueberschuss", year, 2].mw, 6);
			}
		}

		/// <summary>After the run "Korrelationen" offers the subsidiaries and the group.</summary>
		[Fact]
		public void Simulate_TheResultPageOffersTheSubsidiariesAndTheGroup() => F.Run(typeof(HoldingSimulationTests), nameof(ResultPage_));
		static void ResultPage_()
		{
			Simulate_();
			P.Select("Korrelationen");
			var box = P.Ui(() => (System.Windows.Forms.ComboBox)P.Program.CurrentNode.control().GetType().GetField("BoxAlternative1", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(P.Program.CurrentNode.control()));
			var names = P.Ui(() => box.Items.Cast<string>().ToArray());
			Assert.Equal(new[] { "tochter-", "tochter-", "Konzern" }, names.Select(n => n.StartsWith("tochter-") ? "tochter-" : n)); // the saved files' names
		}
	}
}
