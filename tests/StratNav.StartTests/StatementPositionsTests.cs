using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using norlebex.Risiken.Zielwert;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Statement positions the configuration computes from the statement (JAConfig.xml formulas).</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>The equity ratio is the statement's (500 / 900): the covenants show it, and the value-oriented cost of equity with
		/// "ZEQ anpassen" takes it as its equity ratio (as ParameterDCF_ValueOrientedFinancingComputesTheRate with 500 / 900 for ZEQ).</summary>
		[Fact]
		public void EquityRatio_TheCovenantsAndTheAdjustedCostOfEquityFollowTheStatement() => F.Run(GetType(), nameof(EquityRatio_));
		static void EquityRatio_()
		{
			Statement();
			Assert.Matches(new Regex(@"Covenants\s+\d{4}.*?Eigenkapitalquote\s+55,6%", RegexOptions.Singleline), Page("Bonitätsmanagement"));
			P.Select("Parameter DCF-Bewertung");
			P.Ui(() =>
			{
				var typ = Box<ComboBox>("EKKTyp");
				typ.SelectedItem = typ.Items.Cast<object>().Single(i => i.ToString() == "Wertorientierte Finanzierung");
				Application.DoEvents();
				ProgramHost.All(Visible.OfType<norlebex.UWert.Forms.BoxWertorientiert>().Single()).OfType<CheckBox>().Single().Checked = true; // "ZEQ anpassen"
				foreach (var (box, text) in new[] { ("EKKReference", "10"), ("EKQReference", "40"), ("ZEQ", "30") }) Enter<PercentBox>(box, c => c.Text = text);
				Enter<PercentBox>("EKKReference", c => { });
			});
			var u = P.Ui(() => new norlebex.UWert.UWDocument(Doc).UWParameter);
			double i = u.fremdkapitalzins, s = u.Steuersatz2, zeq = 500.0 / 900, rate = (0.4 * i * s * zeq * 0.1 + (1 + (1 - s) * i) * (0.04 + i * (zeq - 0.1))) / zeq / (1 + (1 - s) * i + 0.4 * i * s);
			Assert.Equal(rate.ToString("0.00 %"), P.Ui(() => Box<PercentBox>("EKK").Text));
		}

		/// <summary>The risk-adjusted WACC weighs the run's risk by the capital employed (betriebsnotwendigesVermoegenCE, the adjusted total):
		/// it is not the risk-free rate of 3 % that a capital employed of 0 gives.</summary>
		[Fact]
		public void RiskAdjustedWACC_IsNotTheRiskFreeRate() => F.Run(GetType(), nameof(RiskAdjustedWACC_));
		static void RiskAdjustedWACC_()
		{
			DocumentWithTwoRisks(true);
			P.Select("Parameter DCF-Bewertung");
			P.Ui(() =>
			{
				var typ = Box<ComboBox>("WACCTyp");
				typ.SelectedItem = typ.Items.Cast<object>().Single(i => i.ToString() == "risikoadjustiert");
				Application.DoEvents();
			});
			Assert.Equal(norlebex.UWert.WACCTyp.risikoadjustiert, P.Ui(() => new norlebex.UWert.UWDocument(Doc).UWParameter.WACCTyp));
			Assert.Null(SimulateCommand(200).Error);
			var page = ReportViewerPages.Page("Simulationsergebnisse mehrjährig mit Alternativen");
			var wacc = Regex.Match(page, @" WACC((?: [\d,]+%)*) Mehrperiodiger").Groups[1].Value.Split((char[])null, System.StringSplitOptions.RemoveEmptyEntries);
			Assert.NotEmpty(wacc);
			Assert.DoesNotContain("3%", wacc);
		}

		/// <summary>A measure's residual cost (50) is booked as extraordinary result, which the pre-tax result counts once: "Statische Maßnahmen"
		/// shows 280 less 50 and the interest (5 %) on the 50 the bank finances, 227.50.</summary>
		[Fact]
		public void ResidualCost_LowersThePreTaxResultOnce() => F.Run(GetType(), nameof(ResidualCost_));
		static void ResidualCost_()
		{
			Statement();
			P.Ui(() => Doc.Get(norlebex.Massnahmen.MN.MASSNAHMEN).Standard.Restkosten = 50);
			Assert.Matches(@"Ergebnis vor Steuern\s+280,00 €\s+280,00 €\s+227,50 €", Page("Jahresabschlüsse und Planung"));
		}

		/// <summary>"Universelle Wirkung" with the targets EBITDA and pre-tax result below 0 beside the financial rating's 4.5: each damage first brings
		/// the pre-tax result 280 to 0 at 280 (the rating's class 4.5, a return of 2 %, would need 284: the EBIT 300 down to 16 on the capital employed 800),
		/// where the rating is 5.5 - 50 * 20 / 800 = 4.25; EBITDA (350) then is 70 with the EBITDA-effective damage and stays 350 with the EBIT-effective
		/// damage and the impairment (below EBITDA).</summary>
		[Fact]
		public void UniversalImpact_TheDamagesMoveEBITDAAndThePreTaxResult() => F.Run(GetType(), nameof(ImpactDamages_));
		static void ImpactDamages_()
		{
			Statement();
			P.Ui(() =>
			{
				var targets = Doc.Get<norlebex.Risiken.ImpactData>(norlebex.gesamtrating.GR.ImpactData).Zielposition;
				foreach (var name in new[] { "EBITDA", "ErgebnisVorSteuer" }) targets.Add(new Zielposition { Name = name, Grenze = 0, Verletzung = Zielverletzung.Less });
			});
			var page = Regex.Replace(Page("Universelle Wirkung"), @"\s+", " ");
			foreach (var (line, ebitda) in new[] { ("EBITDA-wirksame Schäden", "70,00"), ("Wertminderungen (Impairment)", "350,00"), ("EBIT-wirksame Schäden", "350,00") })
				Assert.Contains($"{line} Z:4,25 Z:500,00 € Z:{ebitda} € 280,00 € Plan: 0,00 € Diff: 280,00 € Z:0,00 €", page);
		}
	}
}
