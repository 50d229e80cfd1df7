using Evdavik.Services;
using System.Text.RegularExpressions;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The first configuration's "Kennzahlen" node shows the key-figure definition "Bonitaet".</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>The statement's year under the title "Jahresabschluss": sales, EBIT 280 + 20, the pre-tax result, equity, cash and net bank debt.</summary>
		[Fact]
		public void Kennzahlen_TheYearsFigures() => F.Run(GetType(), nameof(Kennzahlen_));
		static void Kennzahlen_()
		{
			Statement();
			var text = Page("Kennzahlen");
			Assert.Matches("Jahresabschluss\\s+\\d{4}", text);
			foreach (var (label, value) in new[] { ("Umsatzerlöse", "1.000,00 €"), ("EBIT", "300,00 €"), ("Ergebnis vor Steuern", "280,00 €"), ("Eigenkapital", "500,00 €"),
				("Liquide Mittel", "100,00 €"), ("Netto-Bankverbindlichkeiten", "200,00 €") })
				Assert.Matches(label + "\\s+" + value, text);
		}
	}

	/// <summary>In the second configuration: the restructuring valuation.</summary>
	[Collection("Program2")]
	public class EigenkapitaldeckungTests
	{
		readonly ProgramFixture2 F;
		public EigenkapitaldeckungTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>Sales 5,000 against costs of 2,000: the pre-tax result 3,000 in every loop, no year needs capital (0,00 €);
		/// its equity coverage is not negative; a loss in some loops is a need.</summary>
		[Fact]
		public void Eigenkapitaldeckung_AYearWithoutCapitalNeedIsNotNegative() => F.Run(typeof(EigenkapitaldeckungTests), nameof(Deckung_));
		static void Deckung_()
		{
			SaniParameterTests.DocumentForTheRestructuring();
			Assert.Null(StratNavCommandTests.SimulateCommand(100).Error);
			var row = Regex.Match(ReportViewerPages.Page("Sanierung Bewertung"), "Eigenkapitaldeckung(.*?)Liquiditätsbedarf").Groups[1].Value;
			Assert.Equal(" +unendlich +unendlich +unendlich +unendlich ", row); // the equity over a need of 0, each year without and with restructuring
			// a loss of 5,000 at p = 0.5: the lower 5 % quantile of the pre-tax result (its template's "reverseniveau") is 3,000 − 5,000, a need of 2,000
			P.Ui(() => { var d = Doc.Risikoinventar().Risiken[0].schaeden[0]; d.haeufigkeit = 0.5; d.Damage.FixedValue = 5000; });
			Assert.Null(StratNavCommandTests.SimulateCommand(100).Error);
			Assert.Contains("(RAC), 1 Jahr 2.000,00 € 2.000,00 € 2.000,00 € 2.000,00 €", ReportViewerPages.Page("Sanierung Bewertung"));
		}
	}
}
