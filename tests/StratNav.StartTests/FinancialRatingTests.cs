using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The shipped financial rating grades the return on capital employed (GKR_ROCE, EBIT / capital employed),
	/// 5.5 - 50 · GKR_ROCE within 1..5, so a loss moves it.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>Two risks (1,000 at p = 1, a triangle 1,000 / 2,000 / 6,000 at p = 0.5) on a plan year with a pre-tax result of 3,500 and equity 1,000:
		/// the run's rating spreads from 1 to 5; without their losses each loop rates 1 (return 350 %).</summary>
		[Fact]
		public void Simulate_ARisksLossSpreadsTheFinancialRating() => F.Run(GetType(), nameof(RatingSpread_));
		static void RatingSpread_()
		{
			DocumentWithTwoRisks(true);
			var r = SimulateCommand(500).Ergebnisse.Result["Finanzrating", 0, 0];
			Assert.True(r.mabw > 0.5, r.mabw.ToString()); // about 31 % of the loops lose 2,490 or more of the 2,500 (rating 5)
			Assert.Equal(5, r.Quantilwert(0.95), 6);
			P.Ui(() => { foreach (var risk in Doc.Risikoinventar().Risiken) risk.ResetSchaeden(); });
			r = SimulateCommand(500).Ergebnisse.Result["Finanzrating", 0, 0];
			Assert.Equal(0, r.mabw, 9);
			Assert.Equal(1, r.mw, 9);
		}

		/// <summary>"Rating-Wirkung" of a plan year with an EBIT of 300,000 on the capital employed 800,000 (rating 1): the return of class
		/// 1.5 / 2.5 / 3.5 / 4.5 (8 / 6 / 4 / 2 %: an EBIT of 64,000 / 48,000 / 32,000 / 16,000) is reached at EBITDA-effective damages of
		/// 236,000 / 252,000 / 268,000 / 284,000; with material 700,000 (an EBIT of 0, rating 5) at revenue 1,064,000 / 1,048,000 / 1,032,000 / 1,016,000.</summary>
		[Fact]
		public void RatingImpact_ADamageAndRevenueReachEachClass() => F.Run(GetType(), nameof(RatingImpactClasses_));
		static void RatingImpactClasses_()
		{
			Statement(1000);
			Assert.Matches("EBITDA-wirksame Schäden\\s+0,00 €\\s+236\\.000,00 €\\s+252\\.000,00 €\\s+268\\.000,00 €\\s+284\\.000,00 €", Page("Rating-Wirkung"));
			P.Ui(() => Doc.PlanJahresabschluesse().letzter()["Material"] = 700000);
			Assert.Matches("Umsatzerlöse \\(Wirkung\\)\\s+1\\.064\\.000,00 €\\s+1\\.048\\.000,00 €\\s+1\\.032\\.000,00 €\\s+1\\.016\\.000,00 €\\s+1\\.000\\.000,00 €", Page("Rating-Wirkung"));
		}
	}

	/// <summary>In the second configuration: the restructuring's fresh equity (the investor's 300 less the 50 to the shareholders, no waivers),
	/// which the restructuring books on the subscribed capital, is this configuration's equity "Mit Sanierung".</summary>
	[Collection("Program2")]
	public class SaniEquityTests
	{
		readonly ProgramFixture2 F;
		public SaniEquityTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		[Fact]
		public void Restructuring_TheFreshEquityRaisesTheEquity() => F.Run(typeof(SaniEquityTests), nameof(FreshEquity_));
		static void FreshEquity_()
		{
			SaniParameterTests.DocumentForTheRestructuring();
			P.Select("Sanierung Parameter");
			P.Ui(() =>
			{
				var boxes = ProgramHost.All(P.Program.CurrentNode.control()).OfType<TextBox>().ToDictionary(b => b.Name);
				foreach (var (box, text) in new[] { ("EKZInvestor", "300"), ("ZuflussGesellschafter", "50"), ("AnteilAmUnternehmen", "40") })
				{
					boxes[box].Focus(); boxes[box].Text = text; boxes["Beratung"].Focus(); Application.DoEvents(); // the focus leaves the box
				}
			});
			var run = StratNavCommandTests.SimulateCommand(100);
			Assert.Null(run.Error);
			var f = run.Ergebnisse;
			for (int y = 0; y < f.MaxPeriods; y++)
				Assert.Equal(250, f.Result["Eigenkapital", y, 1].mw - f.Result["Eigenkapital", y, 0].mw, 6);
		}
	}
}
