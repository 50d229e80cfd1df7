/*
 * Checks that unticking one category in the inventory report's filter removes that category's
 * risks from the report on screen and keeps the others. The filter's private list box is reached
 * by reflection. The expected split comes from Legende over the current document and is compared
 * by label against the page's decoded text.
 */
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The risk reports' filter (037 RisikomatrixFilterControl, wired by RisikoMatrixFilter.Wire).</summary>
	public partial class StratNavCommandTests
	{
		[Fact]
		public void RiskInventoryReport_FilterByCategoryNarrowsIt() => F.Run(typeof(StratNavCommandTests), nameof(CategoryFilter_));
		static void CategoryFilter_()
		{
			NewDocumentWithRisks(); // the inventory report on screen
			var (kept, dropped) = P.Ui(() =>
			{
				var box = (CheckedListBox)typeof(norlebex.Risiken.RisikoMatrix.RisikomatrixFilterControl).GetField("_kategorieListbox", Hidden)
					.GetValue(Find<norlebex.Risiken.RisikoMatrix.RisikomatrixFilterControl>(((norlebex.Risiken.ReportRisikoInventarBase)P.Program.CurrentNode).Form));
				var k = ((norlebex.Risiken.RisikoMatrix.RisikoKategorieViewModel)box.Items[1]).Label; // the first category after "(alle)": all are ticked at first, the user unticks it
				box.SetItemChecked(1, false);
				// Risks with no category count as kept, since their null label never equals k.
				var risks = new norlebex.Risiken.Legende(new Evdavik.Aggr.RDoc(Doc)).legende;
				return (risks.Where(r => r.kategorie?.bezeichnung != k).Select(r => r.risk.bezeichnung()).ToList(), risks.Where(r => r.kategorie?.bezeichnung == k).Select(r => r.risk.bezeichnung()).ToList());
			});
			// HTML entities are decoded so that the plain labels can be found in the page text.
			var text = System.Net.WebUtility.HtmlDecode(PageText("Risikoinventar"));
			// This guards against a pass with nothing checked; dropped may still be empty.
			Assert.NotEmpty(kept);
			Assert.All(kept, t => Assert.Contains(t, text));
			Assert.All(dropped, t => Assert.DoesNotContain(t, text));
		}
	}
}
