using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The overall class of the self-assessment: the PD rfaktor * r^rpotenz (0.04258 % * r^3.693) on the scale's bounds.</summary>
	[Collection("Program")]
	public class RatingClassTests
	{
		readonly ProgramFixture F;
		public RatingClassTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>Best: equity 2,000,000 and cash 1,000,000 (financial rating 1) and every part answered 1: PD 0.0004258 → A (under 1 %);
		/// worst: no equity, no cash and every part 5: 0.0004258 * 5^3.693 = 16 % → C (RConst.xml: A &lt; 0.01, B &lt; 0.05, C &lt; 1).</summary>
		[Fact]
		public void BestAndWorstAnswers_GiveTheBestAndWorstClass() => F.Run(typeof(RatingClassTests), nameof(Classes_));
		static void Classes_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			Assert.Equal(new[] { "A gering", "A gering" }, Classes(2000000, 1000000, 4)); // actual and plan
			Assert.Equal(new[] { "C hoch", "C hoch" }, Classes(0, 0, 0));
		}

		/// <summary>Extras → Einstellungen, "Gesamtrating": the PD's constants show; an edit there stays when "Risikoaggregation",
		/// whose grid edits the same options, is opened after it.</summary>
		[Fact]
		public void ExpertPage_ShowsTheConstants_AndKeepsAnEdit() => F.Run(typeof(RatingClassTests), nameof(Expert_));
		static void Expert_()
		{
			string shown = null;
			P.Answer(f =>
			{
				var tabs = ProgramHost.All(f).OfType<TabControl>().Single();
				TextBox Box(string name) => ProgramHost.All(tabs.SelectedTab).OfType<TextBox>().Single(b => b.Name == name);
				tabs.SelectedTab = tabs.TabPages.Cast<TabPage>().Single(t => t.Text == "Gesamtrating");
				Application.DoEvents();
				shown = Box("rfaktor").Text + " " + Box("rpotenz").Text;
				Box("rfaktor").Text = "0,0005";
				tabs.SelectedTab = tabs.TabPages.Cast<TabPage>().Single(t => t.Text == "Risikoaggregation");
				Application.DoEvents();
				return ProgramHost.Press(f);
			});
			try
			{
				Assert.Empty(P.Command("EditOptions"));
				Assert.Equal("0,0004258 3,693", shown);
				Assert.Equal(0.0005, P.Ui(() => Evdavik.Aggr.SimOptions.RisikoOptions().rfaktor));
			}
			finally { P.Ui(() => Evdavik.Aggr.SimOptions.UIOptions.rfaktor = 0.0004258); }
		}

		/// <summary>Both years' equity and cash, the four sliders of "Selbsteinschätzung" (4 is the best answer), the classes the report shows.</summary>
		static string[] Classes(double ek, double liq, int slider)
		{
			P.Ui(() =>
			{
				var doc = NavBase.Program.CurrentDocument;
				foreach (var ja in new[] { doc.IstJahresabschluesse().letzter(), doc.PlanJahresabschluesse().letzter() }) { ja["Eigenkapital"] = ek; ja["Liquiditaet"] = liq; }
			});
			P.Select("Selbsteinschätzung");
			P.Ui(() => { foreach (var t in ProgramHost.All(P.Program.CurrentNode.control()).OfType<TrackBar>()) t.Value = slider; });
			var page = Regex.Replace(StratNavCommandTests.PageText("Gesamtrating Selbsteinschätzung"), @"\s+", " ");
			return Regex.Matches(page, @"Gesamtrating ([A-Z]+ \w+)").Cast<Match>().Select(m => m.Groups[1].Value).Where(c => !c.StartsWith("Ist") && !c.StartsWith("Plan")).ToArray();
		}
	}

	/// <summary>The third configuration's plan years: a figure typed on a plan year's page reaches FNav's IK rating.</summary>
	[Collection("Program3")]
	public class PlanYears3Tests
	{
		readonly ProgramFixture3 F;
		public PlanYears3Tests(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>Plan-Bilanz: equity 300 and net bank liabilities 700, the plan column's equity ratio 300 / 1,000 = 30 %.</summary>
		[Fact]
		public void PlanBilanz_ReachesTheIKRatingsPlanColumn() => F.Run(typeof(PlanYears3Tests), nameof(PlanBilanz_));
		static void PlanBilanz_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Select("Plan-Bilanz");
			P.Ui(() =>
			{
				foreach (var (name, text) in new[] { ("Eigenkapital", "300"), ("nettobankverbindlichkeiten", "700") })
				{
					var line = ProgramHost.All(P.Window).OfType<norlebex.uprofil.PlanInputControl>().Single(c => c.Name == name && c.Visible);
					line.InputControl.Focus(); line.InputControl.Text = text; Application.DoEvents();
				}
			});
			var page = Regex.Replace(StratNavCommandTests.PageText("IK-Rating").Replace("&nbsp;", " "), @"\s+", " ");
			Assert.Matches(@"Eigenmittelquote \S+ 30%", page);
		}
	}
}
