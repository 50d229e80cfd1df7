using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The fourth configuration's pages that show a single-year run's findings.</summary>
	[Collection("Program4")]
	public class SingleYearResultPagesTests
	{
		readonly ProgramFixture4 F;
		public SingleYearResultPagesTests(ProgramFixture4 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		static string Page(string node) => Regex.Replace(WebUtility.HtmlDecode(StratNavCommandTests.PageText(node)), @"\s+", " ");

		/// <summary>"Rating-Prognose" rates the run's mean figures: empty before a run, then the simulated plan year's equity 1,200 and
		/// liquid funds 700 (as entered: no risk or fluctuation changes them).</summary>
		[Fact]
		public void Simulate_RatingPrognoseShowsTheRunsMeans() => F.Run(typeof(SingleYearResultPagesTests), nameof(Simulate_));
		static void Simulate_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() =>
			{
				var doc = NavBase.Program.CurrentDocument;
				foreach (var ja in new[] { doc.IstJahresabschluesse().letzter(), doc.PlanJahresabschluesse().letzter() })
				{
					ja["Umsatz"] = 5000; ja["Eigenkapital"] = 1200; ja["Liquiditaet"] = 700;
				}
			});
			Assert.DoesNotContain("Eigenkapital", Page("Rating-Prognose"));
			Assert.Empty(P.Command("Simulate"));
			var sf = P.Ui(() => Application.OpenForms.OfType<Evdavik.Aggr.SimulationForm>().Last());
			Assert.True(sf.FinishedEvent.WaitOne(300000));
			Assert.Null(sf.Run.Error);
			var page = Page("Rating-Prognose");
			Assert.Contains("Eigenkapital 1.200,00 €", page);
			Assert.Contains("Liquide Mittel 700,00 €", page);
		}
	}
}
