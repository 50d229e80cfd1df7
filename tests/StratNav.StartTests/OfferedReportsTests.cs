using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using norlebex.BankBranche;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Registered reports the first configuration offers as report viewer nodes.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>"Rating-Cockpit" (beside "Rating-Cockpit-Light"): every bank answer "gut" rates the bank 2, revenue (EBIT) 200,000 on equity 2,000,000, a return of 10 %, rates the finances 1.</summary>
		[Fact]
		public void RatingCockpit_ShowsThePartialRatings() => F.Run(GetType(), nameof(RatingCockpit_));
		static void RatingCockpit_()
		{
			NewDocument();
			P.Ui(() => { var ja = Doc.IstJahresabschluesse().letzter(); ja["Eigenkapital"] = 2000000; ja["Umsatz"] = 200000; });
			P.Select("Bankenrating");
			P.Ui(() => { var form = (WQCtrl.WQForm)Page(); foreach (var f in BankExtension.bankenfragenkatalog.fragen) form.set_antwort(f.nr.ToString(), 1); });
			var page = ReportViewerPages.Page("Rating-Cockpit");
			Assert.Contains("Bankenrating 2 25%", page);
			Assert.Contains("Finanzrating 1 25%", page);
		}

		/// <summary>"Gesamt-Finanzrating + Ratingprognose": the actual and the planned financial rating (equity 2,000,000 with revenue 200,000: 1, without: 5), and the plan's bank liabilities times
		/// the change of the default probability 0.0004258 * r^3.693 between them.</summary>
		[Fact]
		public void GesamtFinanzrating_ShowsTheMoneyEffectOfTheChange() => F.Run(GetType(), nameof(GesamtFinanzrating_));
		static void GesamtFinanzrating_()
		{
			NewDocument();
			P.Ui(() => { var ist = Doc.IstJahresabschluesse().letzter(); ist["Eigenkapital"] = 2000000; ist["Umsatz"] = 200000; Doc.PlanJahresabschluesse().letzter()["Eigenkapital"] = 2000000; });
			P.Select("Plan-Bilanz"); // the plan's bank liabilities, typed on its page
			P.Ui(() =>
			{
				var box = ProgramHost.All(P.Window).OfType<norlebex.uprofil.PlanInputControl>().Single(c => c.Name == "verbindlichkeitenBanken" && c.Visible).InputControl;
				box.Focus(); box.Text = "1000000"; System.Windows.Forms.Application.DoEvents();
			});
			var page = ReportViewerPages.Page("Gesamt-Finanzrating + Ratingprognose");
			var r = Regex.Matches(page, @"Finanzrating (\d,\d)").Cast<Match>().Select(m => double.Parse(m.Groups[1].Value, CultureInfo.GetCultureInfo("de-DE"))).ToArray();
			Assert.Equal(new[] { 1.0, 5.0 }, r);
			var effect = double.Parse(Regex.Match(page, @"Ist\): (-?[\d.]+,\d\d) €").Groups[1].Value, CultureInfo.GetCultureInfo("de-DE"));
			Assert.Equal(1000000 * 0.0004258 * (System.Math.Pow(5, 3.693) - System.Math.Pow(1, 3.693)), effect, 0); // 161.942,7
		}

		/// <summary>"Simulationsergebnisse mehrjährig mit Alternativen" after a run: the WACC of each of the valuation's years, no "NaN%" for the years the run simulates past them.</summary>
		[Fact]
		public void UWertErgebnisseMitAlternativen_ShowsTheValuationsWACC() => F.Run(GetType(), nameof(UWertMix_));
		static void UWertMix_()
		{
			DocumentWithTwoRisks(true);
			Assert.Null(SimulateCommand(200).Error);
			var page = ReportViewerPages.Page("Simulationsergebnisse mehrjährig mit Alternativen");
			// the cost of equity (8 %, no interest-bearing debt) for each of the valuation's years (plan, growth, terminal), the later simulated years empty
			var wacc = Regex.Match(page, @" WACC((?: [\d,]+%)*) Mehrperiodiger").Groups[1].Value.Split((char[])null, System.StringSplitOptions.RemoveEmptyEntries);
			Assert.Equal(Enumerable.Repeat("8%", P.Ui(() => new norlebex.UWert.UWDocument(Doc).TVPeriod + 1)), wacc);
		}

		/// <summary>"Relevanzskala" below its page: the five classes with their limits as shares and amounts of the base, and their texts.</summary>
		[Fact]
		public void Relevanzskala_ShowsTheClassesAmountsAndTexts() => F.Run(GetType(), nameof(Relevanzskala_));
		static void Relevanzskala_()
		{
			NewDocument();
			P.Ui(() => { var rr = Doc.Get(norlebex.Risiken.RI.Risikorelevanz); rr.wert = 2000000; rr.limit23 = 0.04f; });
			var page = ReportViewerPages.Page(@"Relevanzskala\Relevanzskala");
			Assert.Contains("2 1% bis 4% 20.000 bis 80.000 mittel 3 4% bis 10% 80.000 bis 200.000 bedeutend", page);
			Assert.Contains("5 >20% >400.000 bestandsgefährdend", page);
		}

		/// <summary>The base typed on the page "Relevanzskala" (no page set it) gives the page's and the report's amounts and a risk's
		/// class: a loss of 150,000 on the base 2,000,000 (also typed as "2 M€") lies between 5% and 10%, class 3. "3x" typed over it then is no amount: the base stays,
		/// the box is marked (the "3" typed before the "x" was taken).</summary>
		[Fact]
		public void Relevanzskala_TypedBaseGivesTheAmountsAndTheRisksClass() => F.Run(GetType(), nameof(RelevanzBasis_));
		static void RelevanzBasis_()
		{
			NewDocumentWithRisks();
			P.Ui(() => { var s = Doc.Risikoinventar().Risiken[0].schaeden[0]; s.haeufigkeit = 1; s.Damage.FixedValue = 150000; });
			P.Select(@"Risikoanalyse\Relevanzskala");
			void Type(string box, string text) => P.Ui(() => { var b = Find<System.Windows.Forms.TextBox>(Page(), box); b.Focus(); b.SelectAll(); ProgramHost.TypeKeys(text, System.Windows.Forms.Keys.Tab); });
			Type("Basisgroesse", "Umsatz");
			Type("Basiswert", "2000000");
			Assert.Equal("20.000,00 €", P.Ui(() => Find<System.Windows.Forms.DataGridView>(Page()).Rows[0].Cells[2].Value));
			Type("Basiswert", "2 M€");
			Assert.Equal("20.000,00 €", P.Ui(() => Find<System.Windows.Forms.DataGridView>(Page()).Rows[0].Cells[2].Value));
			Type("Basiswert", "3x");
			Assert.NotEqual("", P.Ui(() => ((System.Windows.Forms.ErrorProvider)typeof(norlebex.Risiken.RelevanzSkala).GetField("m_fehler", Hidden).GetValue(Page()))
				.GetError(Find<System.Windows.Forms.TextBox>(Page(), "Basiswert"))));
			Assert.Contains("Basisgröße Umsatz 2.000.000,00 € ", ReportViewerPages.Page(@"Relevanzskala\Relevanzskala"));
			RiskPage(1);
			Assert.EndsWith("Relevanz 3", P.Ui(() => ProgramHost.All(norlebex.Risiken.RisikoBewertungNode.Form).OfType<System.Windows.Forms.Label>().First(l => l.Text.StartsWith("Erwartungswert")).Text));
		}
	}
}
