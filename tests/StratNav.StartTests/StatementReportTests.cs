using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The statement pages and reports on the figures a user enters.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>A new document whose actual and plan year hold: sales 1000, material 400, staff 200, other 50, depreciation 50,
		/// interest 20 (pre-tax result 280), equity 500, cash 100, pensions 100, net bank debt 200 (each times k).</summary>
		static void Statement(double k = 1)
		{
			NewDocument();
			P.Ui(() =>
			{
				foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() })
					foreach (var (n, v) in new[] { ("Umsatz", 1000.0), ("Material", 400.0), ("Personal", 200.0), ("Sonstiges", 50.0), ("Abschreibungen", 50.0), ("Zinsaufwand", 20.0),
						("Eigenkapital", 500.0), ("Liquiditaet", 100.0), ("pensionsrueckstellungen", 100.0), ("nettobankverbindlichkeiten", 200.0) })
						ja[n] = v * k;
			});
		}

		static string Page(string page) => System.Net.WebUtility.HtmlDecode(PageText(page));

		[Fact]
		public void InputPages_ShowTheirTitleAndEveryLine() => F.Run(GetType(), nameof(InputPages_));
		static void InputPages_()
		{
			Statement();
			foreach (var (page, title, last, text) in new[] { ("GuV", "Gewinn- und Verlustrechnung", "Zinsaufwand", "20,00"), ("Plan-Bilanz", "Plan-Bilanz", "nettobankverbindlichkeiten", "200,00"),
				("Planannahmen", "In der Planung verwendete Parameter", "Plan_USD", "1,00") }) // a factor of RF.xml, 1 unless planned
			{
				P.Select(page);
				P.Ui(() =>
				{
					var box = Visible.OfType<GenericJABox>().Single();
					Assert.Equal(title, box.Controls[0].Text);
					var line = box.Controls[last];
					Assert.Contains(ProgramHost.All(line).OfType<TextBox>(), t => t.Text.Trim() == text); // its input
					Assert.True(box.ClientRectangle.Contains(line.Bounds), page + ": " + line.Bounds + " outside " + box.ClientRectangle); // the whole section shows
				});
			}
		}

		[Fact]
		public void DuPont_TheRatiosOfTheStatement() => F.Run(GetType(), nameof(DuPont_));
		static void DuPont_()
		{
			Statement();
			var text = Page("DuPont");
			// the adjusted total 500 + 100 + 200 = 800: EBIT margin 300 / 1000, turnover 1000 / 800, ROCE EBIT 300 / 800, return on equity 280 / 500
			foreach (var (label, value) in new[] { ("Eigenkapitalrendite vor Steuern", "56,0%"), ("Gesamtkapitalrentabilität \\(ROCE\\)", "37,5%"), ("EBIT-Marge", "30,0%"),
				("Kapitalumschlag \\(operativ\\)", "1,25"), ("Bilanzsumme \\(bereinigt\\)", "800,00 €") })
				Assert.Matches(label + "\\s+" + value, text);
		}

		[Fact]
		public void Bonitaetsmanagement_RowsLabelledWithTheirValues_TheRatingReportsShow() => F.Run(GetType(), nameof(Bonitaetsmanagement_));
		static void Bonitaetsmanagement_()
		{
			Statement();
			var text = Page("Bonitätsmanagement");
			// EBIT 280 + 20, its margin 300 / 1000, ROCE 300 / 800
			foreach (var (label, value) in new[] { ("Umsatzerlöse", "1.000,00 €"), ("EBIT", "300,00 €"), ("Ergebnis vor Steuern", "280,00 €"), ("Netto-Bankverbindlichkeiten", "200,00 €"),
				("EBIT-Marge", "30%"), ("Gesamtkapitalrentabilität \\(ROCE\\)", "37,5%") })
				Assert.Matches(label + "\\s+" + value, text);
			Assert.DoesNotContain("unendlich", text);
			Assert.Matches("Bilanzsumme\\s+900,00 €", text); // 800 and cash 100: equity, pensions and the bank liabilities, net plus cash
			Assert.Matches("Eigenkapitalquote\\s+55\\.56%", text); // 500 / 900
			Assert.Matches("Umsatzerlöse\\s+1\\.000,00 €", Page("SuP-Bericht"));
			var errors = P.Rec.Errors.Count;
			Assert.Contains("Gesamtrating Ist", Page("Gesamtrating Selbsteinschätzung"));
			Assert.Contains("AAA/AA", Page("Rating-Cockpit-Light")); // its table of risk and future potential
			Assert.Equal(errors, P.Rec.Errors.Count);
		}

		/// <summary>"Jahresabschlüsse und Planung" adds the version "Statische Massnahmen": material at the measures' quota 0.9 is 360,
		/// the result's gain (40 less 30 % tax, 28) repays bank debt at the valuation's debt rate of 5 %, 1.40 less interest.
		/// Its heading row names each column: the actual year, the plan year's date with each version.</summary>
		[Fact]
		public void JAReport_ShowsThePlanWithTheStaticMeasures() => F.Run(GetType(), nameof(JAReportMeasures_));
		static void JAReportMeasures_()
		{
			Statement();
			P.Ui(() => Doc.Get(norlebex.Massnahmen.MN.MASSNAHMEN).Standard.materialkostenquote = 0.9);
			var text = Page("Jahresabschlüsse und Planung");
			var (ist, plan) = P.Ui(() => (Doc.IstJahresabschluesse().letzter().jahrgang, Doc.PlanJahresabschluesse().letzter().enddate.ToString("d")));
			Assert.Matches(ist + "\\s+" + plan + "\\s+Originalplanung\\s+" + plan + "\\s+Statische Maßnahmen\\s+Umsatzerlöse", text);
			foreach (var (label, values) in new[] { ("Materialaufwand", "400,00 €\\s+400,00 €\\s+360,00 €"), ("Zinsaufwand", "20,00 €\\s+20,00 €\\s+18,60 €"),
				("Ergebnis vor Steuern", "280,00 €\\s+280,00 €\\s+321,40 €") })
				Assert.Matches(label + "\\s+" + values, text);
		}

		/// <summary>A risk's expected loss (probability 1, loss 100) enters "Adjustierte Planung"'s version "Erwartungswerte": the plan
		/// year's pre-tax result 280 less 100, its line "Schäden aus Risiken" listed before the result.</summary>
		[Fact]
		public void Adjustierung_TheRisksExpectedLoss() => F.Run(GetType(), nameof(AdjustierungRisk_));
		static void AdjustierungRisk_()
		{
			Statement();
			Assert.Empty(P.Command("FileGenerateRisk"));
			P.Ui(() =>
			{
				var risks = Doc.Risikoinventar().Risiken;
				foreach (var r in risks) r.ResetSchaeden();
				var s = risks[0].schaeden[0]; s.haeufigkeit = 1; s.Damage.FixedValue = 100;
			});
			Assert.Matches("Zinsaufwand\\s+20,00 €\\s+20,00 €[\\d.,€\\s]*Schäden aus Risiken\\s+0,00 €\\s+100,00 €[\\d.,€\\s]*Außerordentliches Ergebnis[\\d.,€\\s]*Ergebnis vor Steuern\\s+280,00 €\\s+180,00 €", Page("Adjustierte Planung"));
		}

		/// <summary>The JA-Editor fills its year columns on a thread of its own; rebuilding them meanwhile (each showing of the page does, ten
		/// years here) must not end the fill thread or the program: the columns end filled.</summary>
		[Fact]
		public void JAEditor_ColumnsRebuiltWhileTheyFill() => F.Run(GetType(), nameof(JAEditor_));
		static void JAEditor_()
		{
			Statement();
			P.Ui(() => { var plan = Doc.PlanJahresabschluesse(); for (int i = 0; i < 8; i++) { var j = plan.CreateJahresabschluss(); j.enddate = plan.letzter().enddate.AddYears(1); plan.Add(j); } });
			P.Select("JA-Editor");
			var node = P.Ui(() => (Evdavik.Nodes.FormNode)P.Program.CurrentNode);
			var grid = P.Ui(() => Visible.OfType<Evdavik.TGV.TreeGridView>().Single());
			P.Ui(() => { for (var end = DateTime.Now.AddSeconds(3); DateTime.Now < end;) node.ToForm(); });
			for (int i = 0; i < 50 && !(P.Ui(() => grid.Rows[0].Cells["J1"].Value) is double); i++) System.Threading.Thread.Sleep(100);
			Assert.Equal(1000.0, P.Ui(() => grid.Rows[0].Cells["J1"].Value));
		}

		[Fact]
		public void JAUebersicht_ShowsThePlanYears() => F.Run(GetType(), nameof(JAUebersicht_));
		static void JAUebersicht_()
		{
			Statement();
			P.Select("JA-Übersicht");
			var grid = P.Ui(() => Visible.OfType<Evdavik.TGV.TreeGridView>().Single());
			for (int i = 0; i < 50 && P.Ui(() => grid.Rows[0].Cells["J0"].Value) is DBNull; i++) System.Threading.Thread.Sleep(100); // filled on a thread-pool thread
			Assert.Equal(1000.0, P.Ui(() => grid.Rows[0].Cells["J0"].Value));
		}

		/// <summary>The impact pages vary the plan year's positions (revenue first) until the financial rating of the return on capital
		/// (EBIT 300,000 over the capital employed 800,000: rating 1) changes class: the material of class 1.5 / 2.5 / 3.5 / 4.5
		/// (return 8 / 6 / 4 / 2 %) is 636,000 / 652,000 / 668,000 / 684,000.</summary>
		[Fact]
		public void RatingImpact_TheMaterialOfEachClass() => F.Run(GetType(), nameof(RatingImpact_));
		static void RatingImpact_()
		{
			Statement(1000);
			var errors = P.Rec.Errors.Count;
			Assert.Matches("Materialaufwand \\(Fortschreibung\\)\\s+400\\.000,00 €\\s+636\\.000,00 €\\s+652\\.000,00 €\\s+668\\.000,00 €\\s+684\\.000,00 €", Page("Rating-Wirkung"));
			Assert.Matches("Materialaufwand \\(Fortschreibung\\)\\s+684\\.000,00 €\\s+Plan: 400\\.000,00 €\\s+Diff: 284\\.000,00 €\\s+Z:4,5", Page("Universelle Wirkung"));
			Assert.Equal(errors, P.Rec.Errors.Count);
		}

		[Fact]
		public void StatusQuo_SaveAsHTML_WithItsChart() => F.Run(GetType(), nameof(StatusQuo_));
		static void StatusQuo_()
		{
			NewDocument();
			P.Select("Status-Quo");
			var html = Path.Combine(NewDir(), "page.html");
			P.Answer(ProgramHost.FileDialog(html), ProgramHost.Ok(new List<Form>()));
			Assert.Empty(P.Command("SaveAsHTML"));
			Assert.Matches("<img [^>]*width=\"[1-9][0-9]+\" height=\"[1-9][0-9]+\"", File.ReadAllText(html));
		}
	}

	/// <summary>The second configuration's actual year takes its figures on its statement pages.</summary>
	[Collection("Program2")]
	public class StatementPages2Tests
	{
		readonly ProgramFixture2 F;
		public StatementPages2Tests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		[Fact]
		public void TheActualYear_TakesItsBalanceSheet() => F.Run(typeof(StatementPages2Tests), nameof(Bilanz_));
		static void Bilanz_()
		{
			P.Rec.Reply = Evdavik.ConsoleResult.No;
			P.Command("FileNew");
			P.Select("Bilanz");
			P.Ui(() =>
			{
				var line = ProgramHost.All(P.Window).OfType<norlebex.uprofil.IstInputControl>().Single(c => c.Name == "Eigenkapital");
				line.InputControl.Focus(); line.InputControl.Text = "500"; Application.DoEvents();
			});
			P.Select("Finanzrating"); // leaving the page writes it back
			Assert.Equal(500, P.Ui(() => NavBase.Program.CurrentDocument.IstJahresabschluesse().letzter()["Eigenkapital"]));
		}
	}
}
