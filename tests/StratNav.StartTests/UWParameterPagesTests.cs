using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The valuation's parameter pages: what a user types there is what the valuation and its reports use.</summary>
	public partial class StratNavCommandTests
	{
		static double CompanyValue() => P.Ui(() => { var uw = new norlebex.UWert.UWDocument(Doc); return norlebex.UWert.UWRisikozuschlag.Create(uw, uw.SimResultAlternative(0)).Unternehmenswert(); });

		/// <summary>"Parameter DCF-Bewertung": a cost of equity typed there (manual method) is the valuation's, the company value falls with it; phase 1's growth typed there is the document's.</summary>
		[Fact]
		public void ParameterDCF_TheTypedCostOfEquityValuesTheCompany() => F.Run(GetType(), nameof(ParameterDCF_));
		static void ParameterDCF_()
		{
			ValuedDocument();
			var before = CompanyValue();
			P.Select("Parameter DCF-Bewertung");
			P.Ui(() => { Enter<PercentBox>("EKK", c => c.Text = "20"); Enter<IntBox>("Dauer", c => { }); });
			Assert.Equal(0.2, P.Ui(() => new norlebex.UWert.UWDocument(Doc).UWParameter.eigenkapitalkosten), 6);
			Assert.True(CompanyValue() < before, before.ToString());
			P.Ui(() => { Enter<PercentBox>("Wachstumsrate1", c => c.Text = "10"); Enter<IntBox>("Dauer", c => { }); }); // phase 1's growth, which the next run takes
			Assert.Equal(0.1, P.Ui(() => new norlebex.UWert.UWDocument(Doc).Wachstum.WachstumsrateUmsatz1), 9);
		}

		/// <summary>"Parameter DCF-Bewertung" shows the document's rates (fractions) in percent and stores typed percent as fractions: the risk-free rate and the cost of debt (its own percent format).</summary>
		[Fact]
		public void ParameterDCF_RatesInPercent() => F.Run(GetType(), nameof(DCFRates_));
		static void DCFRates_()
		{
			NewDocument();
			P.Select("Parameter DCF-Bewertung");
			P.Ui(() =>
			{
				Assert.Equal(new[] { "3 %", "5,00 %" }, new[] { Box<PercentBox>("RLZ").Text, Box<PercentBox>("FKK").Text });
				Enter<PercentBox>("RLZ", c => c.Text = "4"); Enter<PercentBox>("FKK", c => c.Text = "6"); Enter<PercentBox>("RLZ", c => { });
			});
			var u = P.Ui(() => new norlebex.UWert.UWDocument(Doc).UWParameter);
			Assert.Equal(new[] { 0.04, 0.06 }, new[] { u.rlz, u.fremdkapitalzins });
		}

		/// <summary>The value-oriented cost of equity shows its own box; the reference company's figures typed there give the rate (EKKRWertAuto).</summary>
		[Fact]
		public void ParameterDCF_ValueOrientedFinancingComputesTheRate() => F.Run(GetType(), nameof(WertorientiertEKK_));
		static void WertorientiertEKK_()
		{
			NewDocument();
			P.Select("Parameter DCF-Bewertung");
			P.Ui(() =>
			{
				var typ = Box<ComboBox>("EKKTyp");
				typ.SelectedItem = typ.Items.Cast<object>().Single(i => i.ToString() == "Wertorientierte Finanzierung");
				Application.DoEvents();
				Assert.Single(Visible.OfType<norlebex.UWert.Forms.BoxWertorientiert>());
				foreach (var (box, text) in new[] { ("EKKReference", "10"), ("EKQReference", "40"), ("ZEQ", "30") }) Enter<PercentBox>(box, c => c.Text = text);
				Enter<PercentBox>("EKKReference", c => { });
			});
			var u = P.Ui(() => new norlebex.UWert.UWDocument(Doc).UWParameter);
			Assert.Equal(new[] { 0.1, 0.4, 0.3 }, new[] { u.wertorientiert.EKKReference, u.wertorientiert.EKQReference, u.wertorientiert.ZEQ });
			// i = 5 %, s = 30 %: (0.4·i·s·0.3·0.1 + (1 + 0.7·i)(0.4·0.1 + i·(0.3 - 0.1))) / 0.3 / (1 + 0.7·i + 0.4·i·s)
			double i = u.fremdkapitalzins, s = u.Steuersatz2, rate = (0.4 * i * s * 0.3 * 0.1 + (1 + (1 - s) * i) * (0.04 + i * 0.2)) / 0.3 / (1 + (1 - s) * i + 0.4 * i * s);
			Assert.Equal(rate, P.Ui(() => u.EKKZ(Doc, new norlebex.UWert.EKKParamPerYear(0.5))), 9);
			Assert.Equal(rate.ToString("0.00 %"), P.Ui(() => Box<PercentBox>("EKK").Text));
		}

		/// <summary>"Parameter Multiplikator": the multiplier range typed there is the stochastic multiplier's (its report's Min / likely / Max);
		/// after a run the report shows the exit year's findings (EBIT 3,000 times the multiple drawn from 4 / 6 / 9, on average about 6.33) and the value in t=0 the valuation (UWEndwert) takes;
		/// without risks the sale price and the equity need bear none.</summary>
		[Fact]
		public void ParameterMultiplikator_TheRangeIsTheStochasticMultipliers() => F.Run(GetType(), nameof(Multiplikator_));
		static void Multiplikator_()
		{
			ValuedDocument();
			P.Select("Parameter Multiplikator");
			P.Ui(() =>
			{
				foreach (var (caption, text) in new[] { ("Multiplikator min", "4"), ("Multiplikator Plan", "6"), ("Multiplikator max", "9"), ("Multiplikator min", "4") })
				{
					var label = Visible.OfType<Label>().First(l => l.Text == caption);
					var box = ((TableLayoutPanel)label.Parent).GetControlFromPosition(1, ((TableLayoutPanel)label.Parent).GetRow(label));
					box.Focus(); Application.DoEvents(); box.Text = text; Application.DoEvents();
				}
			});
			Assert.Contains("4 6 9", ReportViewerPages.Page("Bewertungsmodell stochastischer Multiplikator"));
			var run = SimulateCommand(200);
			Assert.Null(run.Error);
			var price = run.Ergebnisse.Result["EndwertPreis", 0, 0].mw;
			Assert.InRange(price, 18000, 20000);
			var value = P.Ui(() => { var uw = new norlebex.UWert.UWDocument(Doc); return new norlebex.UWert.UWEndwert(uw, 0).Unternehmenswert(); });
			var page = ReportViewerPages.Page("Bewertungsmodell stochastischer Multiplikator");
			Assert.Contains($"t=0 3.000,00 Multiplikator {price / 3000:N2} Net Book Value im Jahr t=0 0,00 Unsicherer Exitpreis im Jahr t=0 {price:N2}", page);
			Assert.Contains("Unternehmenswert " + value.ToString("N2"), page);
			Assert.Contains("Verkaufspreisrisiko 0,00 Eigenkapitalbedarf 0,00", page);
		}

		/// <summary>The stochastic multiplier with the exit year 2027 (t=1, after the plan year) and two risks: the report shows the payouts typed on
		/// the plan year's page, certain (the fixed payout 100 at the risk-free rate, 100 / 1.03) and uncertain (the payout ratio 0.5 of the run's annual
		/// surplus, typed as 50 %, at the cost of equity over t+1 years, / 1.08²), the company value,
		/// and the risks: the sale price's and the equity need, each the loss at the low 5 % end of its figure (exit price in t=1, profit in t=0).</summary>
		[Fact]
		public void StochasticMultiplier_ExitYear2027_PayoutsRisksAndValue() => F.Run(GetType(), nameof(ExitYear2027_));
		static void ExitYear2027_()
		{
			DocumentWithTwoRisks(true);
			P.Ui(() =>
			{
				var e = new norlebex.UWert.UWDocument(Doc).UWParameter.Endwert; e.Year = 1; e.FaktorMin = e.FaktorPlan = e.FaktorMax = 5;
			});
			P.Select("Plan-Bilanz");
			P.Ui(() =>
			{
				var boxes = ProgramHost.All(P.Window).OfType<norlebex.uprofil.PlanInputControl>().Where(c => c.Visible).ToList();
				foreach (var (line, text) in new[] { ("FesteAusschuettung", "100"), ("ausschuettungsquote", "50") })
				{
					boxes.Single(c => c.Name == line).InputControl.Focus(); Application.DoEvents();
					boxes.Single(c => c.Name == line).InputControl.Text = text;
					boxes.First(c => c.Name != line).InputControl.Focus(); Application.DoEvents();
				}
			});
			P.Select("Risiken"); // leaving the page writes it back
			Assert.Equal(new[] { 100, 0.5 }, P.Ui(() => new[] { "FesteAusschuettung", "ausschuettungsquote" }.Select(n => Doc.PlanJahresabschluesse().letzter()[n])));
			var run = SimulateCommand(200);
			Assert.Null(run.Error);
			var unsicher = run.Ergebnisse.Result["unsichereAusschuettung", 0, 0].mw;
			Assert.True(unsicher > 0, unsicher.ToString());
			double Loss(string name, int year) => System.Math.Max(0, -run.Ergebnisse.Result[name, year, 0].Quantilwert(0.95));
			var value = P.Ui(() => new norlebex.UWert.UWEndwert(new norlebex.UWert.UWDocument(Doc), 0).Unternehmenswert());
			var page = ReportViewerPages.Page("Bewertungsmodell stochastischer Multiplikator");
			Assert.Contains($"Verkaufspreisrisiko {Loss("EndwertPreis", 1):N2} Eigenkapitalbedarf {Loss("Gewinn", 0):N2}", page);
			Assert.Contains($"Ausschüttungen {100 / 1.03 + unsicher / 1.08 / 1.08:N2} Wert unsicherer Ausschüttungen {unsicher / 1.08 / 1.08:N2} Wert sicherer Ausschüttungen {100 / 1.03:N2}", page);
			Assert.Contains("Unternehmenswert " + value.ToString("N2"), page);
		}

		/// <summary>"Darstellung Unternehmenswert": the demand growth typed there is the valuation's (the Impairment-Test shows it).</summary>
		[Fact]
		public void Darstellung_TheDemandGrowthIsTheValuations() => F.Run(GetType(), nameof(Darstellung_));
		static void Darstellung_()
		{
			NewDocument();
			P.Select("Darstellung Unternehmenswert");
			P.Ui(() => { Enter<DoubleBox>("Nachfragewachstumsrate", c => c.Text = "2,5"); Enter<DoubleBox>("Boersenwert", c => { }); });
			P.Select("Impairment-Test");
			Assert.Equal("2,5 %", P.Ui(() => Box<Label>("Nachfragewachstum").Text));
		}
	}

	/// <summary>The second configuration's restructuring valuation parameters.</summary>
	[Collection("Program2")]
	public class SaniParameterTests
	{
		readonly ProgramFixture2 F;
		public SaniParameterTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>"Sanierung Bewertungsparameter": the phase-2 growth typed there values the restructuring; with the same seed 2 % for the default 1 % raises the company value (its terminal value, free cash flow / (WACC - growth + default rest), here about 3 % - growth: nearly doubled).</summary>
		[Fact]
		public void SaniParameter_ThePhase2GrowthValuesTheRestructuring() => F.Run(typeof(SaniParameterTests), nameof(SaniParameter_));
		/// <summary>A document with the actual and plan year of a company with revenue 5,000, net bank debt of 800 and a balance sheet of 2,800 (equity, cash and net bank debt).</summary>
		internal static void DocumentForTheRestructuring()
		{
			TreeWalkTests.DocumentWithData();
			P.Ui(() =>
			{
				foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() })
				{
					foreach (var k in new[] { "Material", "Personal", "Eigenkapital", "Liquiditaet" }) ja[k] = 1000;
					ja["Umsatz"] = 5000; ja["nettobankverbindlichkeiten"] = 800;
				}
			});
		}

		static void SaniParameter_()
		{
			DocumentForTheRestructuring();
			var before = Simulate();
			P.Select("Sanierung Bewertungsparameter");
			P.Ui(() =>
			{
				var boxes = ProgramHost.All(P.Program.CurrentNode.control()).OfType<TextBox>().ToDictionary(b => b.Name);
				boxes["wachstumsrate2"].Focus(); Application.DoEvents(); boxes["wachstumsrate2"].Text = "2"; boxes["EKK"].Focus(); Application.DoEvents();
			});
			Assert.Equal(0.02, P.Ui(() => new norlebex.UWert.UWDocument(Doc).Wachstum.WachstumsrateUmsatz2), 9);
			var after = Simulate();
			Assert.True(after > 1.5 * before, $"{before} {after}");
		}

		/// <summary>The seeded restructuring run (100 loops): the mean company value with restructuring.</summary>
		static double Simulate()
		{
			P.Ui(() => Central.Instance.Get<Evdavik.Destiny.Randomizer>(Evdavik.Destiny.Randomizer.Key).Seed = "42");
			var run = StratNavCommandTests.SimulateCommand(100);
			Assert.Null(run.Error);
			return run.Ergebnisse.Result["UnternehmenswertMitSanierung", 0, 0].mw;
		}
	}
}
