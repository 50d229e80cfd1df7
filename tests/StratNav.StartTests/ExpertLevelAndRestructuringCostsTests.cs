using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The expert level filters "Expertenempfehlung" (the print page's footer in the print: PrintFooterTests.cs).</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>"Experten" level 5: "Expertenempfehlung" lists the one risk of relevance 5, level 1 all risks.</summary>
		[Fact]
		public void ExpertLevel_TheReportListsTheRisksReachingIt() => F.Run(typeof(StratNavCommandTests), nameof(ExpertLevel_));
		static void ExpertLevel_()
		{
			NewDocumentWithRisks();
			var titles = P.Ui(() =>
			{
				var risks = Doc.Risikoinventar().Risiken;
				foreach (var r in risks) r.Relevanz = new relevanz(r == risks[0] ? 5 : 1);
				return risks.Select(r => r.bezeichnung()).ToArray();
			});
			int Listed(int level)
			{
				P.Answer(f =>
				{
					if (Tab(f, "Experten") == null) return true;
					ProgramHost.All(ProgramHost.All(f).OfType<norlebex.Risiken.ExpertPage>().Single()).OfType<ComboBox>().Single().SelectedIndex = level - 1;
					return ProgramHost.Press(f, "OK");
				});
				Assert.Empty(P.Command("EditOptions"));
				var page = ReportViewerPages.Page("Expertenempfehlung");
				return titles.Count(t => page.Contains(t));
			}
			Assert.Equal(1, Listed(5));
			Assert.Equal(titles.Length, Listed(1));
			Assert.True(titles.Length > 1);
		}
	}

	/// <summary>In the second configuration: the restructuring's costs and the "Kreditbewertung" pick.</summary>
	[Collection("Program2")]
	public class SaniCostsTests
	{
		readonly ProgramFixture2 F;
		public SaniCostsTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		static void Enter(string box, string text)
		{
			var boxes = ProgramHost.All(P.Program.CurrentNode.control()).OfType<TextBox>().ToDictionary(b => b.Name);
			boxes[box].Focus(); boxes[box].Text = text; boxes["EKZInvestor"].Focus(); Application.DoEvents(); // the focus leaves the box
		}

		/// <summary>"Sanierungsaufwand (Beratung)" 300 and "Sonstiger Sanierungsaufwand" 200: with the same seed "Mit Sanierung" is worth less, "Ohne" the same.</summary>
		[Fact]
		public void RestructuringCosts_LowerTheValueWithRestructuring() => F.Run(typeof(SaniCostsTests), nameof(Costs_));
		static void Costs_()
		{
			SaniParameterTests.DocumentForTheRestructuring();
			(double ohne, double mit) Values()
			{
				P.Ui(() => Central.Instance.Get<Evdavik.Destiny.Randomizer>(Evdavik.Destiny.Randomizer.Key).Seed = "42");
				var run = StratNavCommandTests.SimulateCommand(100);
				Assert.Null(run.Error);
				return (run.Ergebnisse.Result["UnternehmenswertOhneSanierung", 0, 0].mw, run.Ergebnisse.Result["UnternehmenswertMitSanierung", 0, 0].mw);
			}
			var before = Values();
			P.Select("Sanierung Parameter");
			P.Ui(() => { Enter("Beratung", "300"); Enter("Sonstiges", "200"); });
			var after = Values();
			Assert.Equal(before.ohne, after.ohne, 6);
			Assert.True(after.mit < before.mit - 100, $"{before} {after}");
		}

		/// <summary>"Kreditbewertung": "gemäß Finanzrating" picked, then 25 typed into "Steuersatz" and the field left: the pick stays, on the page and in the document.</summary>
		[Fact]
		public void Kreditbewertung_ThePickSurvivesAnotherFieldsEntry() => F.Run(typeof(SaniCostsTests), nameof(Pick_));
		static void Pick_()
		{
			SaniParameterTests.DocumentForTheRestructuring();
			P.Select("Sanierung Parameter");
			P.Ui(() =>
			{
				var pick = ProgramHost.All(P.Program.CurrentNode.control()).OfType<RadioButton>().Single(b => b.Name == "RadioButton2");
				pick.PerformClick();
				Enter("Steuersatz", "25");
				Assert.True(pick.Checked);
			});
			var sp = P.Ui(() => new norlebex.Sanierung.SaniDocument(Doc).sp);
			Assert.True(sp.EternityFinanzrating);
			Assert.Equal(0.25, sp.SaniSteuersatz, 9);
		}
	}
}
