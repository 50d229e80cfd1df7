using System.Text.RegularExpressions;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>FNav's IK rating (026) in the third configuration: its key figures come from the statement the user enters.</summary>
	[Collection("Program3")]
	public class IKRatingTests
	{
		readonly ProgramFixture3 F;
		public IKRatingTests(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>Sales 5,000,000 in both years; equity 1,200,000 and net bank liabilities 800,000 in the actual year, 300,000 and 2,500,000
		/// in the plan year. Equity ratio 1.2 / 2.0 = 60 % and 0.3 / 2.8 = 10.7 %; net debt / EBITDA 0.8 / 5 = 0.16 and 2.5 / 5 = 0.5;
		/// the catalogue's PD exp(-4 - 10 x ratio): 0.00005 (class 1, PD 0.05 %) and 0.0063 (class 3, PD 0.5 %).</summary>
		[Fact]
		public void IKRating_RatesTheStatementsKeyFigures() => F.Run(typeof(IKRatingTests), nameof(Rating_));
		static void Rating_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() =>
			{
				var doc = NavBase.Program.CurrentDocument;
				foreach (var (ja, ek, bank) in new[] { (doc.IstJahresabschluesse().letzter(), 1200000, 800000), (doc.PlanJahresabschluesse().letzter(), 300000, 2500000) })
				{
					ja["Umsatz"] = 5000000; ja["Eigenkapital"] = ek; ja["nettobankverbindlichkeiten"] = bank;
				}
			});
			var page = Regex.Replace(StratNavCommandTests.PageText("IK-Rating").Replace("&nbsp;", " "), @"\s+", " ");
			Assert.Contains("Eigenmittelquote 60% 10,7%", page);
			Assert.Contains("Nettoverschuldung / EBITDA 0,16 0,5", page);
			Assert.Contains("Finanzrating 0,1% 0,5% Rating 1 3", page);
		}
	}
}
