using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The complex credit line (extension KxKreditrahmen) in the fourth shipped configuration: the simulation's insolvency check takes its illiquidity.</summary>
	[Collection("Program4")]
	public class KxKreditrahmenTests
	{
		readonly ProgramFixture4 F;
		public KxKreditrahmenTests(ProgramFixture4 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>Runs the command "Simulate" (Extras, "Simulation starten"); the run once its progress form has closed.</summary>
		static Evdavik.Aggr.RunSimulation Simulate()
		{
			Assert.Empty(P.Command("Simulate"));
			var sf = P.Ui(() => Application.OpenForms.OfType<Evdavik.Aggr.SimulationForm>().Last());
			Assert.True(sf.FinishedEvent.WaitOne(300000));
			for (int i = 0; i < 100 && P.Ui(() => sf.Visible); i++) System.Threading.Thread.Sleep(100);
			return sf.Run;
		}

		/// <summary>A document with bank liabilities of 2000 and a risk: the run's illiquidity is the credit line's (no page edits its parameters;
		/// with the default formulas the line is its lower credit line), so a line below the liabilities makes every run illiquid, one above none.</summary>
		[Fact]
		public void Simulate_TheCreditLinesIlliquidityTakesEffect() => F.Run(typeof(KxKreditrahmenTests), nameof(Simulate_));
		static void Simulate_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() =>
			{
				foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() })
				{
					foreach (var k in new[] { "Material", "Personal", "Eigenkapital", "Liquiditaet" }) ja[k] = 1000;
					ja["Umsatz"] = 5000;
					ja["verbindlichkeitenBanken"] = 2000;
				}
			});
			Assert.Empty(P.Command("FileGenerateRisk"));
			P.Ui(() =>
			{
				var risks = Doc.Risikoinventar().Risiken;
				foreach (var r in risks) r.ResetSchaeden();
				var s = risks[0].schaeden[0]; s.haeufigkeit = 0.5; s.Damage.FixedValue = 3000;
			});
			var line = P.Ui(() => Doc.Get(norlebex.KreditSpiegel.KS.KreditrahmenParameter));
			foreach (var (limit, illiquid) in new[] { (1500.0, 1.0), (2500.0, 0.0) })
			{
				line.UntererKreditrahmen = limit;
				var run = Simulate();
				Assert.Null(run.Error);
				Assert.Equal(illiquid, run.Ergebnisse.Likeliness["Illiquiditaet", 0, 0].Probability);
				Assert.Equal(illiquid, run.Ergebnisse.Likeliness["Insolvenz", 0, 0].Probability);
			}
		}
	}
}
