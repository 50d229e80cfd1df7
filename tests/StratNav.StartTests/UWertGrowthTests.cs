using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The valuation's years after the plan and its options tab.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>The first year after the plan grows the sales at phase 1's rate and depreciates the fixed assets and the investment (a quota of the sales) made at mid-year; the interest is the rate (5 % by default) of the bank debt.
		/// The depreciation quota is typed in percent on "Parameter DCF-Bewertung" (growth box, in the row of its caption; a letter is refused and marked).</summary>
		[Fact]
		public void UWert_TheFirstYearAfterThePlanGrowsAndDepreciates() => F.Run(typeof(StratNavCommandTests), nameof(UWertGrowth_));
		static void UWertGrowth_()
		{
			NewDocument();
			P.Ui(() =>
			{
				var plan = Doc.PlanJahresabschluesse().letzter();
				foreach (var (k, v) in new[] { ("Umsatz", 1200000.0), ("Material", 480000.0), ("immobileSA", 300000.0), ("mobileSA", 240000.0), ("verbindlichkeitenBanken", 300000.0) }) plan[k] = v;
				var w = new norlebex.UWert.UWDocument(Doc).Wachstum;
				w.LaengePhase1 = 3; w.WachstumsrateUmsatz1 = 0.05; w.Investitionsquote1 = 0.06; w.Investitionszeitpunkt1 = 0.5;
				var kr = norlebex.KreditSpiegel.KSSetup.CreateDispo(); Doc.Get(norlebex.KreditSpiegel.KS.Kredite).AddKredit(kr); kr.OnActivate();
			});
			P.Select("Parameter DCF-Bewertung");
			P.Ui(() =>
			{
				var label = Visible.OfType<Label>().First(l => l.Text.StartsWith("Abschreibungsquote Phase 1"));
				var box = (Evdavik.BaseCtrl.PercentBox)((TableLayoutPanel)label.Parent).GetControlFromPosition(1, ((TableLayoutPanel)label.Parent).GetRow(label));
				Assert.Equal("Abschreibungsquote1", box.Name);
				Enter<Evdavik.BaseCtrl.PercentBox>(box.Name, c => c.Text = "x"); Enter<Evdavik.BaseCtrl.PercentBox>("Wachstumsrate1", c => { });
				Assert.NotEmpty(box.ErrorProvider.GetError(box));
				Enter<Evdavik.BaseCtrl.PercentBox>(box.Name, c => c.Text = "10"); Enter<Evdavik.BaseCtrl.PercentBox>("Wachstumsrate1", c => { });
			});
			var run = SimulateCommand(400);
			Assert.Null(run.Error);
			int y = P.Ui(() => Doc.PlanJahresabschluesse().Count()); // the first year after the plan
			Assert.Equal(1260000, run.Ergebnisse.Result["Umsatz", y, 0].mw, 0);
			// the pre-tax result: sales - material 504,000 - depreciation 57,780 (0.1 * (540,000 + 0.06 * 1,260,000 * 0.5)) - interest 15,000 (5 % of the bank debt)
			Assert.Equal(683220, run.Ergebnisse.Result["ErgebnisVorSteuer", y, 0].mw, 0);
		}

		/// <summary>"Adjustierte Planung" shows the actual year, the plan year and the years after the plan (sales: phase 1 grows 2 % a year for 5 years, phase 2 1 %).</summary>
		[Fact]
		public void Adjustierung_ShowsTheYearsAfterThePlan() => F.Run(typeof(StratNavCommandTests), nameof(Adjustierung_));
		static void Adjustierung_()
		{
			NewDocument();
			P.Ui(() => { foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() }) ja["Umsatz"] = 5000; });
			Assert.Contains("Umsatzerlöse 5.000,00 € 5.000,00 € 5.100,00 € 5.202,00 € 5.306,04 € 5.412,16 € 5.520,40 € 5.575,61 €", ReportViewerPages.Page("Adjustierte Planung"));
		}

		/// <summary>The options tab "Unternehmensbewertung" shows its fractions in percent and stores typed percent as fractions.</summary>
		[Fact]
		public void UWert_TheOptionsTabShowsAndStoresPercent() => F.Run(typeof(StratNavCommandTests), nameof(UWertPercent_));
		static void UWertPercent_()
		{
			NewDocument();
			string shown = null;
			P.Answer(f =>
			{
				var page = ProgramHost.All(f).OfType<TabPage>().First(t => t.Text == "Unternehmensbewertung");
				((TabControl)page.Parent).SelectedTab = page;
				var box = ProgramHost.All(page).OfType<Evdavik.BaseCtrl.PercentBox>().Single(b => b.Name == "Zieleigenkapitalquote");
				shown = box.Text;
				box.Text = "50";
				f.ValidateChildren();
				return ProgramHost.Press(f, "OK") || ProgramHost.Press(f);
			});
			Assert.Empty(P.Command("EditOptions"));
			Assert.Equal("30 %", shown); // the default target equity ratio 0.3
			Assert.Equal(0.5, P.Ui(() => new norlebex.UWert.UWDocument(Doc).UWParameter.zieleigenkapitalquote), 6);
		}
	}
}
