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

		/// <summary>"Rating-Prognose" rates the run's mean figures: empty before a run, then the simulated plan year's return on capital,
		/// the pre-tax result 60 over the equity 1,200 (as entered: no risk or fluctuation changes them), 5.0 %, with its class beside it:
		/// midway between the bounds 6 % and 4 % (ratings 1.5 and 2.5), class 2 + 1 = 3, and so rating 3.</summary>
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
					ja["Umsatz"] = 60; ja["Eigenkapital"] = 1200; ja["Liquiditaet"] = 700;
				}
			});
			Assert.DoesNotContain("Gesamtkapitalrentabilität", Page("Rating-Prognose"));
			Assert.Empty(P.Command("Simulate"));
			var sf = P.Ui(() => Application.OpenForms.OfType<Evdavik.Aggr.SimulationForm>().Last());
			Assert.True(sf.FinishedEvent.WaitOne(300000));
			Assert.Null(sf.Run.Error);
			var page = Page("Rating-Prognose");
			Assert.Contains("Gesamtkapitalrentabilität (ROCE) 5,0 % 3,0", page);
			Assert.Contains("Finanzrating 3,0", page);
		}

		/// <summary>A new risk's loss of 1000 at probability 1, typed into the amount box below its assessment's scenarios:
		/// the run's mean pre-tax result falls from 3000 (5000 - 1000 - 1000) by it.</summary>
		[Fact]
		public void Simulate_ATypedFixedLossLowersThePreTaxResult() => F.Run(typeof(SingleYearResultPagesTests), nameof(TypedLoss_));
		static void TypedLoss_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() => { var ja = NavBase.Program.CurrentDocument.PlanJahresabschluesse().letzter(); ja["Umsatz"] = 5000; ja["Material"] = 1000; ja["Personal"] = 1000; });
			P.Select("Risiken");
			P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<Button>().First(b => b.Text == "Neues Risiko").PerformClick());
			P.Select("Bewertung");
			P.Ui(() =>
			{
				var page = norlebex.Risiken.RisikoBewertungNode.Form;
				page.Grid.CurrentCell = page.Grid[1, 0]; page.Grid.BeginEdit(true); page.Grid.EditingControl.Text = "1"; page.Grid.EndEdit();
				var box = ProgramHost.All(page).OfType<Evdavik.Distribution.CabinetTextControl>().Single().Controls.OfType<TextBox>().Single();
				Assert.False(box.ReadOnly);
				box.Text = "1000";
				typeof(Control).GetMethod("OnValidated", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(box, new object[] { System.EventArgs.Empty }); // leaving the box
			});
			Assert.Empty(P.Command("Simulate"));
			var sf = P.Ui(() => Application.OpenForms.OfType<Evdavik.Aggr.SimulationForm>().Last());
			Assert.True(sf.FinishedEvent.WaitOne(300000));
			Assert.Null(sf.Run.Error);
			Assert.Equal(2000, sf.Run.Ergebnisse.Result["ErgebnisVorSteuer", 0, 0].mw, 6);
		}
	}
}
