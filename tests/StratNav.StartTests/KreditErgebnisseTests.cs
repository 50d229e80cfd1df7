using Evdavik.Services;
using norlebex.KreditSpiegel;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	public partial class StratNavCommandTests
	{
		/// <summary>"KreditergebnisseByBank" after a run of 500 loops with an annuity of 100,000 (10 years, 5 %) at Sparkasse, a bullet
		/// loan of 50,000 at Volksbank and an overdraft line: each bank's credits with their remaining debt at each period's end.</summary>
		[Fact]
		public void Simulate_KreditergebnisseByBankShowsEachBanksCredits() => F.Run(typeof(StratNavCommandTests), nameof(ByBank_));
		static void ByBank_()
		{
			DocumentWithTwoRisks(true);
			P.Ui(() =>
			{
				var start = Doc.PlanJahresabschluesse()[0].startdate;
				var a = KSSetup.CreateAnnuitaet(); a.id = "A1"; a.nominal = 100000; a.bank = "Sparkasse"; a.anfang = start;
				a.Phasen[0].TotalLength = new norlebex.Divers.DaySpan(10, 0, 0); a.Phasen[0].Zinssatz = new norlebex.Risikofaktor.ZinsDefinition(0.05);
				var e = KSSetup.CreateEndKredit(); e.id = "E1"; e.nominal = 50000; e.bank = "Volksbank"; e.anfang = start;
				e.Phasen[0].TotalLength = new norlebex.Divers.DaySpan(5, 0, 0); e.Phasen[0].Zinssatz = new norlebex.Risikofaktor.ZinsDefinition(0.04);
				Doc.Get(KS.Kredite).AddKredit(a); Doc.Get(KS.Kredite).AddKredit(e);
			});
			Assert.Null(SimulateCommand(500).Error);
			var page = System.Text.RegularExpressions.Regex.Replace(System.Net.WebUtility.HtmlDecode(PageText("KreditergebnisseByBank")), @"\s+", " ");
			// each bank's sum: the annuity after its first year: 100,000 * 1.05 - 12,950.46 (100,000 * 0.05 / (1 - 1.05^-10)); the bullet loan whole
			Assert.Contains("Sparkasse, , Ohne Haftung 0,00 € 92.049,54 €", page);
			Assert.Contains("Volksbank, , Ohne Haftung 0,00 € 50.000,00 €", page);
		}
	}
}
