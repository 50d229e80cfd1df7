using Xunit;

namespace StratNav.Tests
{
	/// <summary>The key-figure reports (039 uprofil, JAConfig.xml report definitions) as report pages of "Finanzen und Rating".</summary>
	public partial class StratNavCommandTests
	{
		[Fact]
		public void Umsatzkennzahlen_TheSalesFiguresOfTheStatement() => F.Run(GetType(), nameof(Umsatzkennzahlen_));
		static void Umsatzkennzahlen_()
		{
			Statement();
			var text = Page("Umsatzkennzahlen-Ist");
			// EBIT 280 + 20, its margin 300 / 1000, return on sales 280 / 1000, turnover 1000 / 800
			foreach (var (label, value) in new[] { ("Umsatzerlöse", "1.000,00 €"), ("EBIT", "300,00 €"), ("EBIT-Marge", "30%"), ("Umsatzrendite", "28%"), ("Kapitalumschlag \\(operativ\\)", "1,25") })
				Assert.Matches(label + "\\s+" + value, text);
		}
	}
}
