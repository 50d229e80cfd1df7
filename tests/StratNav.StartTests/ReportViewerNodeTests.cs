using System;
using System.Linq;
using System.Text.RegularExpressions;
using Evdavik;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Registered reports the configurations show as report viewer nodes.</summary>
	static class ReportViewerPages
	{
		/// <summary>The page at this path below the root, its entities decoded and its white space collapsed.</summary>
		internal static string Page(string path) => Regex.Replace(System.Net.WebUtility.HtmlDecode(StratNavCommandTests.PageText(path)), @"\s+", " ");
	}

	[Collection("Program")]
	public class ValueChainReportTests
	{
		readonly ProgramFixture F;
		public ValueChainReportTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>"Wertschöpfungskette" under its page shows the document's stages; opened directly and left, the page (left with it,
		/// never shown) keeps them.</summary>
		[Fact]
		public void TheReportShowsTheStages_LeavingItKeepsThem() => F.Run(typeof(ValueChainReportTests), nameof(Stages_));
		static void Stages_()
		{
			P.Rec.Reply = ConsoleResult.No;
			P.Command("FileNew");
			const string report = @"Unternehmensanalyse\Wertschöpfungskette\Wertschöpfungskette";
			Assert.Contains("1 Beschaffung 2 Produktion 3 Marketing und Vertrieb 4 Kundendienst", ReportViewerPages.Page(report));
			P.Select("Risiken");
			Assert.Equal(4, P.Ui(() => NavBase.Program.CurrentDocument.Get(UP.Wertschoepfungskette).Length));
			Assert.Contains("4 Kundendienst", ReportViewerPages.Page(report));
		}
	}

	[Collection("Program2")]
	public class SaniPlanReportTests
	{
		readonly ProgramFixture2 F;
		public SaniPlanReportTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>"Sanierung Planung" shows the plan, its static measures (none here) and the plan with the adjustments' expected value:
		/// revenue 5,500,000 with the triangle -20 % / -10 % / +5 % (expected -8.33 %) gives 5,041,666.67, on the line labelled as the
		/// report definition's position.</summary>
		[Fact]
		public void TheReportShowsThePlanWithTheExpectedAdjustment() => F.Run(typeof(SaniPlanReportTests), nameof(Plan_));
		static void Plan_()
		{
			P.Rec.Reply = ConsoleResult.No;
			P.Command("FileNew");
			P.Ui(() =>
			{
				var doc = NavBase.Program.CurrentDocument;
				doc.PlanJahresabschluesse()[0]["Umsatz"] = 5500000;
				var a = doc.Get(Evdavik.Aggr.Basics.DREIECK)["menge"]; a.minimum = -0.2; a.normal = -0.1; a.maximum = 0.05;
			});
			Assert.Contains("Umsatzerlöse 0,00 € 5.500.000,00 € 5.500.000,00 € 5.041.666,67 €", ReportViewerPages.Page(@"Sanierung\Sanierung Planung"));
		}
	}
}
