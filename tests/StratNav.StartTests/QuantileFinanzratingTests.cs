using System.Linq;
using Xunit;

namespace StratNav.Tests
{
	public partial class StratNavCommandTests
	{
		/// <summary>"Quantile Finanzrating" after a run: its last row, the run's rating (the configuration's switch
		/// "Finanzrating Quantile simulieren" collects it), shows a mean class between 1 and 5.</summary>
		[Fact]
		public void Simulate_QuantileFinanzratingShowsTheRunsRating() => F.Run(typeof(StratNavCommandTests), nameof(QuantileRating_));
		static void QuantileRating_()
		{
			DocumentWithTwoRisks(true);
			Assert.Null(SimulateCommand(500).Error);
			var page = System.Net.WebUtility.HtmlDecode(PageText("Quantile Finanzrating"));
			var row = page.Substring(page.LastIndexOf("Finanzrating") + 12).Split((char[])null, System.StringSplitOptions.RemoveEmptyEntries);
			Assert.InRange(double.Parse(row.First(), System.Globalization.CultureInfo.GetCultureInfo("de-DE")), 1, 5);
		}
	}
}
