using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using norlebex.KreditSpiegel;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The overdraft parameters on the options page "Kreditspiegel" (052 FormDispoParameter), in the second configuration's restructuring run.</summary>
	[Collection("Program2")]
	public class DispoParameterTests
	{
		readonly ProgramFixture2 F;
		public DispoParameterTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>Bank debt of 800 under a credit line of 1,000 is never illiquid; over a line of 500 it is illiquid, and so
		/// insolvent, in every run; the bank's row on "Sanierung Bewertung" has its probability of a gain.</summary>
		[Fact]
		public void CreditLine_OfTheOptionsPage_DecidesIlliquidity() => F.Run(typeof(DispoParameterTests), nameof(CreditLine_));
		static void CreditLine_()
		{
			P.Rec.Reply = ConsoleResult.No;
			P.Command("FileNew"); // the WPF result nodes are missing under Mono
			P.Ui(() =>
			{
				Doc.Get(KS.Kredite).AddKredit(KSSetup.CreateDispo());
				var loan = KSSetup.CreateTilgung(); loan.nominal = 500; loan.anfang = Doc.IstJahresabschluesse().letzter().enddate.AddDays(1); // a loan the bank values
				loan.Phasen[1].Zinssatz.Festzins = 0.05; loan.Phasen[1].TotalLength = new norlebex.Divers.DaySpan(5, 0, 0);
				Doc.Get(KS.Kredite).AddKredit(loan);
				foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() }) ja["verbindlichkeitenBanken"] = 800;
			});
			var f = Simulate("1000");
			Assert.All(Conditions(f, "Illiquiditaet"), p => Assert.Equal(0, p));
			f = Simulate("500");
			Assert.All(Conditions(f, "Illiquiditaet").Concat(Conditions(f, "Insolvenz")), p => Assert.Equal(1, p));
			// the bank's probability of a gain: no abort condition set, so no run defaults (never, never), where the values with and without are equal
			// by name: the program takes the references of the loaded assemblies (this one too) as its modules, and beside a reference
			// to the restructuring credits the third configuration's Finanznavigator refuses to start
			var bank = System.Type.GetType("norlebex.Sanierung.Kredite.BankRenditen, norlebex.Sanierung.Kredite", true);
			Assert.Equal(0.0, P.Ui(() => (double)bank.GetProperty("WktPositiveWertaenderung").GetValue(System.Activator.CreateInstance(bank, Doc))));
		}

		/// <summary>The credit-line calculator beside the line computes from the first plan year: 10,000 movables at 50 %
		/// and 20,000 receivables at 25 % give 10,000, each label beside its box; the factor goes into the document's weights, the
		/// threshold into the parameters (the page's own threshold box shows it and, untouched, keeps it).</summary>
		[Fact]
		public void CreditLineCalculator_OfTheOptionsPage_ComputesFromThePlanYear() => F.Run(typeof(DispoParameterTests), nameof(Calculator_));
		static void Calculator_()
		{
			P.Rec.Reply = ConsoleResult.No;
			P.Command("FileNew");
			P.Ui(() => { var j = new Evdavik.Aggr.RDoc(Doc).planungen[0]; j["mobileSA"] = 10000; j["forderungen"] = 20000; });
			string sum = null, shown = null;
			int offset = 0;
			P.Answer(f =>
			{
				var page = ProgramHost.All(f).OfType<TabPage>().First(t => t.Text == "Kreditspiegel");
				((TabControl)page.Parent).SelectedTab = page;
				Application.DoEvents();
				ProgramHost.All(page).Single(b => b.Name == "mobileSA").Text = "50";
				ProgramHost.All(page).Single(b => b.Name == "Forderungen").Text = "25";
				ProgramHost.All(page).First(b => b.Name == "MaxLimi").Text = "9"; // FormLiquiditaetsParameter's
				sum = ProgramHost.All(page).Single(b => b.Name == "MaxKreditrahmen1").Text;
				offset = ProgramHost.All(page).Single(b => b.Name == "LmobileSA").Top - ProgramHost.All(page).Single(b => b.Name == "mobileSA").Top;
				f.ValidateChildren();
				shown = ProgramHost.All(page).Last(b => b.Name == "MaxLimi").Text;
				return ProgramHost.Press(f, "OK");
			});
			Assert.Empty(P.Command("EditOptions"));
			Assert.StartsWith("10.000,00", sum);
			Assert.InRange(offset, -10, 0);
			Assert.Equal("9,00", shown);
			Assert.Equal(0.5, P.Ui(() => Doc.Get(teldarel.KRahmen.KR.Kreditrahmen).mobileSA));
			Assert.Equal(9, P.Ui(() => Doc.Get(KS.DispoParameter).MaxLimi));
		}

		static System.Collections.Generic.IEnumerable<double> Conditions(Evdavik.Sim.Findings f, string name) =>
			Enumerable.Range(0, f.MaxPeriods).SelectMany(p => new[] { 0, 1 }.Select(a => f.Likeliness[name, p, a].Probability));

		/// <summary>Enters the lower credit line ("maximaler Kreditrahmen" below the key figure's lower bound) and simulates.</summary>
		static Evdavik.Sim.Findings Simulate(string line)
		{
			P.Answer(f =>
			{
				var page = ProgramHost.All(f).OfType<TabPage>().First(t => t.Text == "Kreditspiegel");
				((TabControl)page.Parent).SelectedTab = page;
				Application.DoEvents();
				ProgramHost.All(page).Single(b => b.Name == "UnterKreditrahmen").Text = line;
				f.ValidateChildren();
				return ProgramHost.Press(f, "OK");
			});
			Assert.Empty(P.Command("EditOptions"));
			var loops = Evdavik.Aggr.SimOptions.CurrentInstance.loops;
			Evdavik.Aggr.SimOptions.CurrentInstance.loops = 100;
			try
			{
				Assert.Empty(P.Command("Simulate"));
				var sf = P.Ui(() => Application.OpenForms.OfType<Evdavik.Aggr.SimulationForm>().Last());
				Assert.True(sf.FinishedEvent.WaitOne(300000));
				Assert.Null(sf.Run.Error);
				return sf.Run.Ergebnisse;
			}
			finally { Evdavik.Aggr.SimOptions.CurrentInstance.loops = loops; }
		}
	}
}
