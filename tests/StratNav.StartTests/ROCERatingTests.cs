using System.Text.RegularExpressions;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The return on capital GKR_ROCE is the financial rating's, EBIT over the capital employed; a rating table's figure
	/// shows the class 1..5 the rating counts (first configuration).</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>The actual year of the issue: revenue (here as given), material 300,000, staff 250,000, other 80,000, depreciation 40,000,
		/// interest 12,000; equity 400,000, cash 80,000, pensions 50,000, net bank debt 220,000 (capital employed 670,000).</summary>
		static void Statement92(double revenue)
		{
			NewDocument();
			P.Ui(() =>
			{
				var ja = Doc.IstJahresabschluesse().letzter();
				foreach (var (n, v) in new[] { ("Umsatz", revenue), ("Material", 300000.0), ("Personal", 250000.0), ("Sonstiges", 80000.0), ("Abschreibungen", 40000.0),
					("Zinsaufwand", 12000.0), ("Eigenkapital", 400000.0), ("Liquiditaet", 80000.0), ("pensionsrueckstellungen", 50000.0), ("nettobankverbindlichkeiten", 220000.0) })
					ja[n] = v;
			});
		}

		/// <summary>Revenue 800,000: EBIT 130,000 / 670,000 = 19.4 % (not the pre-tax result's 118,000 / 670,000 = 17.6 %) in the key-figure report
		/// and on "Bonitätsmanagement" in the covenants and the rating table.</summary>
		[Fact]
		public void GKR_ROCE_IsTheRatingsEBITOverTheCapitalEmployed() => F.Run(GetType(), nameof(Roce92_));
		static void Roce92_()
		{
			Statement92(800000);
			Assert.Matches(@"Gesamtkapitalrentabilität \(ROCE\)\s+19,4%", Page("Sonstigekennzahlen-Ist+Plan"));
			Assert.Equal(2, Regex.Matches(Page("Bonitätsmanagement"), @"Gesamtkapitalrentabilität \(ROCE\)\s+19,4\s?%").Count);
		}

		/// <summary>Revenue 703,500: EBIT 33,500, a return of 5 %, rates 5.5 - 50 · 5 % = 3.0; the table's one figure shows that class, as its total.</summary>
		[Fact]
		public void RatingTable_TheFiguresClassIsTheRatings() => F.Run(GetType(), nameof(RatingClass92_));
		static void RatingClass92_()
		{
			Statement92(703500);
			Assert.Matches(@"\(ROCE\)\s+5,0 %\s+3,0\s+Finanzrating\s+3,0", Page("Bonitätsmanagement"));
		}
	}
}
