using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The valuation's default probability of the financial rating, its drawn multiple and its cost of debt "Zinsen".</summary>
	public partial class StratNavCommandTests
	{
		static void Commit(ComboBox box, int index)
		{
			box.Focus(); box.SelectedIndex = index;
			typeof(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(box, new object[] { EventArgs.Empty }); // as the user's pick
			Application.DoEvents();
		}

		/// <summary>"PD anpassen: Finanzrating": the DCF's default probability is the run's "FinanzratingPD", each loop's rfaktor · rating^rpotenz
		/// (the company's pre-tax result 3,000 on its equity 1,000 rates 1: 0.0004258 · 1^3.693), so the options' factor doubled doubles it; the company value is lower than with "ohne".</summary>
		[Fact]
		public void PDAnpassenFinanzrating_TheDCFTakesTheRatingsDefaultProbability() => F.Run(GetType(), nameof(FinanzratingPD_));
		static void FinanzratingPD_()
		{
			ValuedDocument();
			P.Select("Parameter DCF-Bewertung");
			P.Ui(() => Commit(Box<ComboBox>("BoxPDAnpassen"), 1));
			var u = P.Ui(() => new norlebex.UWert.UWDocument(Doc).UWParameter);
			Assert.Equal(norlebex.UWert.PDAnpassen.finanzrating, u.PDAnpassen);
			var run = SimulateCommand(200);
			Assert.Null(run.Error);
			int tv = P.Ui(() => new norlebex.UWert.UWDocument(Doc).TVPeriod);
			double pd = run.Ergebnisse.Result["FinanzratingPD", tv, 0].mw;
			Assert.Equal(0.0004258, pd, 9);
			var mit = CompanyValue();
			P.Ui(() => u.PDAnpassen = norlebex.UWert.PDAnpassen.ohne);
			Assert.True(mit < CompanyValue(), $"{mit} {CompanyValue()}");
			var options = (RisikoOptions)Evdavik.Aggr.SimOptions.RisikoOptions();
			options.rfaktor *= 2;
			try { Assert.Equal(2 * pd, SimulateCommand(200).Ergebnisse.Result["FinanzratingPD", tv, 0].mw, 6); }
			finally { options.rfaktor /= 2; }
		}

		/// <summary>"Parameter Multiplikator" 4 / 6 / 10: each loop draws its multiple from that triangle, so the exit price (EBIT 3,000 times it) spreads
		/// around the mean 20,000 with the triangle's deviation, its low 5 % end 3,000 · (4 + √0.6) = 14,324; with 6 / 6 / 6 it is 18,000 in every loop.</summary>
		[Fact]
		public void ParameterMultiplikator_EachLoopDrawsTheMultiple() => F.Run(GetType(), nameof(DrawnMultiple_));
		static void DrawnMultiple_()
		{
			ValuedDocument();
			Evdavik.Sim.Result Price(string min, string plan, string max)
			{
				P.Select("Parameter Multiplikator");
				P.Ui(() =>
				{
					foreach (var (caption, text) in new[] { ("Multiplikator min", min), ("Multiplikator Plan", plan), ("Multiplikator max", max), ("Multiplikator min", min) })
					{
						var label = Visible.OfType<Label>().First(l => l.Text == caption);
						var box = ((TableLayoutPanel)label.Parent).GetControlFromPosition(1, ((TableLayoutPanel)label.Parent).GetRow(label));
						box.Focus(); Application.DoEvents(); box.Text = text; Application.DoEvents();
					}
				});
				var run = SimulateCommand(2000);
				Assert.Null(run.Error);
				return run.Ergebnisse.Result["EndwertPreis", 0, 0];
			}
			var r = Price("4", "6", "10");
			Assert.InRange(r.mw, 19600, 20400);
			Assert.InRange(r.mabw, 3500, 4000); // 3,000 · √(28 / 18)
			Assert.InRange(r.Quantilwert(0.95), 13800, 14800); // its risk: the low end (ReverseNiveau)
			r = Price("6", "6", "6");
			Assert.Equal(18000, r.mw, 6);
			Assert.Equal(0, r.mabw, 6);
		}

		/// <summary>Cost of debt "Zinsen": the implicit interest rate, interest over interest-bearing debt (the plan year 40 / 1,000; the years after the plan
		/// at the manual 6 %): without "Zeitverlauf anpassen" the first year's 4 % in every year, with it each year's; each values the company otherwise than "manuell".</summary>
		[Fact]
		public void FremdkapitalkostenZinsen_TheStatementsInterestRate() => F.Run(GetType(), nameof(Zinsen_));
		static void Zinsen_()
		{
			ValuedDocument();
			P.Ui(() => { var plan = Doc.PlanJahresabschluesse().letzter(); plan["Zinsaufwand"] = 40; plan["verbindlichkeitenBanken"] = 1000; });
			Assert.Equal(0.04, P.Ui(() => Doc.PlanJahresabschluesse().letzter()["ImpliziterZinssatz"]), 9);
			P.Select("Parameter DCF-Bewertung");
			P.Ui(() => { Enter<PercentBox>("FKK", c => c.Text = "6"); Enter<IntBox>("Dauer", c => { }); });
			Assert.Null(SimulateCommand(200).Error);
			var uw = P.Ui(() => new norlebex.UWert.UWDocument(Doc));
			double Rate(int year) => P.Ui(() => uw.UWParameter.FKK().Fremdkapitalkosten(new norlebex.UWert.WACCParamPerSimYear(uw.SimResultAlternative(0), null, year)));
			Assert.Equal(0.06, Rate(1), 9);
			var manuell = CompanyValue();
			P.Ui(() => { var typ = Box<ComboBox>("FKKTyp"); typ.Focus(); typ.SelectedIndex = 1; Application.DoEvents(); });
			Assert.Equal(norlebex.UWert.FKZinsTyp.Zinsen, uw.UWParameter.fremdkapitalzinstyp);
			Assert.Equal(0.04, Rate(0), 9);
			Assert.Equal(0.04, Rate(1), 9);
			var ersterJahr = CompanyValue();
			Assert.NotEqual(manuell, ersterJahr);
			P.Ui(() => { var box = Visible.OfType<CheckBox>().Single(c => c.Parent.Parent is norlebex.UWert.Forms.BoxFKZinsen); box.Focus(); box.Checked = true; Application.DoEvents(); });
			Assert.True(uw.UWParameter.FKKAnpassen);
			Assert.Equal(0.04, Rate(0), 9);
			Assert.Equal(0.06, Rate(1), 9);
			Assert.NotEqual(ersterJahr, CompanyValue());
		}
	}
	/// <summary>In the second configuration: the restructuring's "FinanzratingPD2" is each loop's default probability of its financial rating,
	/// not 0 (at least the best rating's 0.0004258, at most 0.0004258 · 5^3.693 of the worst); the default rest "gemäß Finanzrating" takes it.</summary>
	[Collection("Program2")]
	public class SaniFinanzratingPDTests
	{
		readonly ProgramFixture2 F;
		public SaniFinanzratingPDTests(ProgramFixture2 f) { F = f; }

		[Fact]
		public void Restructuring_ReadsTheRatingsDefaultProbability() => F.Run(typeof(SaniFinanzratingPDTests), nameof(PD2_));
		static void PD2_()
		{
			SaniParameterTests.DocumentForTheRestructuring();
			var run = StratNavCommandTests.SimulateCommand(100);
			Assert.Null(run.Error);
			var f = run.Ergebnisse;
			var pd2 = f.Result["FinanzratingPD2", f.MaxPeriods - 1, 0].mw;
			Assert.InRange(pd2, 0.0004258 - 1e-9, 0.0004258 * Math.Pow(5, 3.693) + 1e-6);
			Assert.Equal(pd2, norlebex.Sanierung.Kredite.BankRenditen.AusfallRest(new norlebex.Sanierung.SaniParameter { EternityFinanzrating = true }, f, 0), 9);
		}
	}
}
